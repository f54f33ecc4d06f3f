-- Activity list: projects, the view the list reads (one row per agenda item and participant),
-- the list's options and seed activities.
CREATE TABLE IF NOT EXISTS Cliente (Id INTEGER PRIMARY KEY AUTOINCREMENT, Nombre TEXT);
CREATE TABLE Proyecto (Id INTEGER PRIMARY KEY, Nombre TEXT NOT NULL, IdCliente INTEGER REFERENCES Cliente(Id), Privado INTEGER DEFAULT 0);

-- FECHA is the item's day as a number yyyymmdd; FULTACC its last action, text yyyyMMddHHmm.
-- MODO, MARCA and VISTO are the participant's (CONTRATO) own. The CASTs keep the key and NOT NULL
-- constraints of the base columns out of the rows read (an item has a row per participant; a
-- LEFT JOIN may give no project or creator).
CREATE VIEW Vw_Tarea_Trabajo_Corta AS
SELECT CAST(a.Id AS INTEGER) AS ID,
       CAST(strftime('%Y%m%d', a.Fecha) AS INTEGER) AS FECHA,
       strftime('%H:%M', a.Fecha) AS HORA,
       a.Asunto AS ASUNTO,
       a.Tipo AS TIPO,
       CAST(p.Nombre AS TEXT) AS NBPROYECTO,
       cl.Nombre AS NBCLIENTE,
       a.IdCreador AS CREADOR,
       CAST(e.Nombre AS TEXT) AS NBCREADOR,
       e.Apellidos AS APELLCREADOR,
       a.Fact AS FACT,
       t.Modo AS MODO,
       t.Marca AS MARCA,
       t.Visto AS VISTO,
       COALESCE(cp.Nombre, ca.Nombre) AS NBACTIVIDAD,
       t.ContratoId AS CONTRATO,
       a.FUltAcc AS FULTACC,
       a.IdProyecto AS Proyecto
FROM Agenda a
JOIN AgendaTrabajo t ON t.IdAgenda = a.Id
LEFT JOIN Proyecto p ON p.Id = a.IdProyecto
LEFT JOIN Cliente cl ON cl.Id = p.IdCliente
LEFT JOIN Contrato c ON c.Id = a.IdCreador
LEFT JOIN Empleado e ON e.Id = c.IdEmpleado
LEFT JOIN CatalogAgenda ca ON ca.Tipo = a.Tipo
LEFT JOIN Proceso pr ON pr.IdAgenda = a.Id
LEFT JOIN CatalogProceso cp ON cp.Id = pr.CatalogProcesoId;

INSERT OR IGNORE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('LISTAACTIVIDADES_IMPRESIONXACTIVIDAD', 1, 1, NULL),
  ('LISTAACTIVIDADES_IMPRESION2EXCEL', 1, 1, NULL),
  ('LISTAACTIVIDADES_IMPRESIONLISTA', 1, 1, NULL),
  ('LISTAACTIVIDADES_FILTROXTIPOACTIVIDAD', 1, 1, NULL),
  ('LISTAACTIVIDADES_VER_COLUMNA_MARCA', 1, 1, NULL),
  ('LISTAACTIVIDADES_MARCARCOMOLEIDO', 1, 1, NULL),
  ('LISTAACTIVIDADES_MARCARCOMONOLEIDO', 1, 1, NULL),
  ('LISTAACTIVIDADES_MARCASEGUIMIENTO', 1, 1, NULL),
  ('LISTAACTIVIDADES_DESMARCASEGUIMIENTO', 1, 1, NULL),
  ('LISTAACTIVIDADES_PAGINAR_RESULTADOS', 1, 1, NULL),
  ('CONFIG_MOSTRAR_TEXTO_ICONOS', 0, 0, NULL);
-- Rows per page of the list.
INSERT OR IGNORE INTO Configuracion (Clave, Valor1, Valor2) VALUES ('LISTAACTIVIDADES_TAMANIO_PAGINA', NULL, '10');

INSERT OR IGNORE INTO Cliente (Id, Nombre) VALUES (1, 'Talleres Norte'), (3, 'Viveros Este');
INSERT INTO Proyecto (Id, Nombre, IdCliente, Privado) VALUES (1, 'Renovación de flota', 1, 0), (2, 'Jardines municipales', 3, 0);

-- Seed activities (March 2024, one in February and one acted on in April). Contracts: 1 admin, 2 ana, 3 luis.
INSERT INTO Agenda (Id, Tipo, Fecha, Minutos, Asunto, Descripcion, IdCreador, IdProyecto, FNew, FUltAcc) VALUES
  (1001, 1, '2024-03-05 09:00:00', 60, 'Preparar informe trimestral', NULL, 2, 1, '2024-03-01 08:00:00', '202403050900'),
  (1002, 3, '2024-03-05 11:30:00', 90, 'Reunión de seguimiento de flota', NULL, 3, 1, '2024-03-01 08:10:00', '202403051130'),
  (1003, 4, '2024-03-05 16:00:00', 15, 'Llamar a Talleres Norte', NULL, 2, 1, '2024-03-01 08:20:00', '202403051600'),
  (1004, 2, '2024-03-06 10:00:00', 0, 'Envío de presupuesto', NULL, 2, 2, '2024-03-02 09:00:00', '202403061000'),
  (1005, 5, '2024-03-06 12:00:00', 0, 'Vacaciones de verano', NULL, 2, NULL, '2024-03-02 09:10:00', '202403061200'),
  (1006, 6, '2024-03-07 10:00:00', 120, 'Visita a viveros', NULL, 1, 2, '2024-03-02 09:20:00', '202403071000'),
  (1007, 1, '2024-03-08 09:30:00', 30, 'Actualizar fichas de clientes', NULL, 2, NULL, '2024-03-03 10:00:00', '202403080930'),
  (1008, 1, '2024-03-12 09:00:00', 45, 'Revisar contratos de mantenimiento', NULL, 2, 1, '2024-03-04 10:00:00', '202403120900'),
  (1009, 4, '2024-03-12 13:00:00', 10, 'Llamada de confirmación', NULL, 2, 1, '2024-03-04 10:10:00', '202403121300'),
  (1010, 3, '2024-03-12 17:00:00', 60, 'Reunión de equipo comercial', NULL, 1, NULL, '2024-03-04 10:20:00', '202403121700'),
  (1011, 2, '2024-03-14 08:30:00', 0, 'Envío de catálogo', NULL, 2, 2, '2024-03-05 11:00:00', '202403140830'),
  (1012, 1, '2024-03-15 12:00:00', 30, 'Archivar documentación', NULL, 2, NULL, '2024-03-05 11:10:00', '202403151200'),
  (1013, 6, '2024-03-19 10:30:00', 90, 'Visita a Talleres Norte', NULL, 2, 1, '2024-03-05 11:20:00', '202403191030'),
  (1014, 1, '2024-03-21 15:00:00', 60, 'Cerrar incidencias abiertas', NULL, 2, NULL, '2024-03-05 11:30:00', '202403211500'),
  (1015, 4, '2024-03-05 10:00:00', 20, 'Llamada a proveedor', NULL, 3, NULL, '2024-03-01 09:00:00', '202403051000'),
  (1016, 1, '2024-02-28 09:00:00', 30, 'Planificar marzo', NULL, 2, NULL, '2024-02-20 09:00:00', '202402280900'),
  (1017, 3, '2024-03-20 10:00:00', 60, 'Reunión aplazada a abril', NULL, 2, NULL, '2024-03-10 09:00:00', '202404021000'),
  (1018, 1, '2024-03-26 09:00:00', 30, 'Revisar pedidos', NULL, 2, NULL, '2024-03-10 09:10:00', '202403260900'),
  (1019, 2, '2024-03-27 09:00:00', 0, 'Envío de facturas', NULL, 2, NULL, '2024-03-10 09:20:00', '202403270900');
INSERT INTO Proceso (IdAgenda, CatalogProcesoId, CatalogFaseId, FechaInicio) VALUES (1005, 1, 1, '2024-03-06 12:00:00');
INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Modo, Visto, Marca, IdContratoQuienIncorpora, CuandoIncorpora) VALUES
  (1001, 2, 0, 1, 0, 2, '2024-03-01 08:00:00'),
  (1002, 3, 0, 1, 0, 3, '2024-03-01 08:10:00'),
  (1002, 2, 0, 0, 0, 3, '2024-03-01 08:10:00'),
  (1003, 2, 0, 0, 1, 2, '2024-03-01 08:20:00'),
  (1004, 2, 0, 1, 0, 2, '2024-03-02 09:00:00'),
  (1005, 2, 0, 0, 0, 2, '2024-03-02 09:10:00'),
  (1006, 1, 0, 1, 0, 1, '2024-03-02 09:20:00'),
  (1006, 2, 1, 0, 0, 1, '2024-03-02 09:20:00'),
  (1007, 2, 0, 1, 0, 2, '2024-03-03 10:00:00'),
  (1008, 2, 0, 0, 0, 2, '2024-03-04 10:00:00'),
  (1009, 2, 0, 0, 0, 2, '2024-03-04 10:10:00'),
  (1010, 1, 0, 1, 0, 1, '2024-03-04 10:20:00'),
  (1010, 2, 0, 0, 0, 1, '2024-03-04 10:20:00'),
  (1010, 3, 0, 0, 0, 1, '2024-03-04 10:20:00'),
  (1011, 2, 0, 1, 0, 2, '2024-03-05 11:00:00'),
  (1012, 2, 0, 1, 0, 2, '2024-03-05 11:10:00'),
  (1013, 2, 0, 0, 1, 2, '2024-03-05 11:20:00'),
  (1014, 2, 0, 0, 0, 2, '2024-03-05 11:30:00'),
  (1015, 3, 0, 0, 0, 3, '2024-03-01 09:00:00'),
  (1016, 2, 0, 1, 0, 2, '2024-02-20 09:00:00'),
  (1017, 2, 0, 0, 0, 2, '2024-03-10 09:00:00'),
  (1018, 2, 0, 0, 0, 2, '2024-03-10 09:10:00'),
  (1018, 3, 0, 0, 0, 2, '2024-03-10 09:10:00'),
  (1019, 2, 0, 0, 0, 2, '2024-03-10 09:20:00');
