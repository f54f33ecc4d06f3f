-- Reports: the report server (an outside host; its stand-in is served under /jasperserver/), the
-- account the pages log in with, and three report repositories whose calculation (Calculo: rows
-- Clave, Valor) describes the viewer's report, one report with parameters, and a folder.
ALTER TABLE Repositorio ADD COLUMN Calculo TEXT;
INSERT OR REPLACE INTO Configuracion (Clave, Valor1, Valor2) VALUES
  ('CONFIG_JASPER_URL', NULL, '/jasperserver/client/visualize.js'),
  ('CONFIG_JASPER_RESTSERVER', NULL, '/jasperserver/'),
  ('CONFIG_JASPER_ORGANIZACION', NULL, 'intranet'),
  ('CONFIG_JASPER_USUARIO', NULL, 'informes'),
  ('CONFIG_JASPER_PASSWORD', NULL, 'informes'),
  ('CONFIG_APPKEY', NULL, 'agenda');
INSERT INTO Repositorio (Id, Nombre, TituloExtendido, Tipo, Oculto, Calculo) VALUES
  ('7', '¬Visor de informes', NULL, 5, 1, 'SELECT ''ruta'' AS Clave, ''/informes/actividades/mensual'' AS Valor UNION ALL SELECT ''atrib:height'', ''700'''),
  ('8', '¬Actividades por proyecto', NULL, 5, 1, 'SELECT ''ruta'' AS Clave, ''/informes/actividades/por_proyecto'' AS Valor UNION ALL SELECT ''param:Contrato'', ''[@MiContratoId]'' UNION ALL SELECT ''param:Año'', ''2024'''),
  ('9', '¬Informes de actividades', NULL, 5, 1, 'SELECT ''ruta'' AS Clave, ''/informes/actividades'' AS Valor UNION ALL SELECT ''param:Contrato'', ''[@MiContratoId]''');
