-- Documents, answers and the toolbar's extras on the activity / process page.
INSERT INTO CatalogBoton (IdTipo, Grupo, Orden, Titulo, Tooltip) VALUES
  (34, 101, 5, '¬Documentos', '¬Documentos'),
  (19, 102, 9, '¬Añadir documento', '¬Añadir un documento');
-- Forbidden file types (extensions), and how old a temporary file may get (minutes).
INSERT INTO Configuracion (Clave, Valor1, Valor2) VALUES
  ('CONFIG_FICHEROS_PROHIBIDOS', NULL, 'exe;bat;cmd;js;vbs'),
  ('CONFIG_FILE_TIME_TMP_FILES', NULL, '120');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('AGENDA_DOCUMENTOS', 1, 1, NULL),
  ('AGENDA_DOCUMENTOS_NUEVO', 1, 1, NULL),
  ('AGENDA_CONTADOR_DOCUMENTOS', 1, 1, NULL),
  ('CONFIG_AGENDA_GUARDAR_ARCHIVOS_AL_INCORPORAR', 0, 0, NULL);
-- Answers: reply to the creator and notify everyone (the plain reply shows when notices are off).
INSERT INTO CatalogBoton (IdTipo, Grupo, Orden, Titulo, Tooltip) VALUES
  (7, 102, 10, '¬Responder', '¬Responder'),
  (8, 102, 11, '¬Responder', '¬Responder al creador'),
  (9, 102, 12, '¬Notificar a todos', '¬Responder con aviso a todos los participantes'),
  (18, 102, 13, '¬Marcar para seguimiento', '¬Marcar para seguimiento');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('AGENDA_RESPUESTAS_NOTIFICAR', 1, 1, NULL),
  ('CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR', 1, 1, NULL),
  ('CONFIG_AGENDA_VER_RESPUESTAS_POR_DEFECTO', 1, 1, NULL);
