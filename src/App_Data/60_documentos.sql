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
-- Toolbar extras: previous and next items, add the next one, open in a new window, the follow-up
-- tab, and a custom action (it puts the item in progress and tells the user).
INSERT INTO CatalogBoton (IdTipo, Grupo, Orden, Titulo, Tooltip, Accion) VALUES
  (35, 101, 6, '¬Seguimiento', '¬Actividades del mismo proyecto', NULL),
  (10, 102, 14, '¬Anterior', '¬Anterior', NULL),
  (11, 102, 15, '¬Siguiente', '¬Siguiente', NULL),
  (12, 102, 16, '¬Añadir siguiente', '¬Añadir la actividad siguiente', NULL),
  (20, 102, 17, '¬Nueva ventana', '¬Abrir en una ventana nueva', NULL),
  (1000, 102, 18, '¬Poner en curso', '¬Marca la actividad como en curso', 'UPDATE Agenda SET EstadoActividad = 1 WHERE Id = @p0; SELECT 1 AS TipoFuncion, ''¬La actividad está en curso'' AS Valor');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('AGENDA_ANTERIOR', 1, 1, NULL),
  ('AGENDA_SIGUIENTE', 1, 1, NULL),
  ('AGENDA_ANIADIRPROXIMA', 1, 1, NULL),
  ('AGENDA_ABRIRENNUEVAVENTANA', 1, 1, NULL),
  ('LISTAACTIVIDADES_MARCASEGUIMIENTO', 1, 1, NULL);
-- Signature: the documents a branch needs signed, and what each token was given to sign.
CREATE TABLE CatalogBifurcacionDocumento (IdBifurcacion INTEGER NOT NULL REFERENCES CatalogBifurcacion(Id), Nombre TEXT NOT NULL);
CREATE TABLE AgendaFirma (Id INTEGER PRIMARY KEY AUTOINCREMENT, Token TEXT NOT NULL, IdAgenda INTEGER NOT NULL, IdBifurcacion INTEGER, Documento TEXT, Firmado INTEGER DEFAULT 0, IdContrato INTEGER, Fecha TEXT);
INSERT INTO CatalogBifurcacion (Id, CatalogFaseId, CatalogFaseDestinoId, Texto, Orden, MsjAyuda) VALUES (6, 1, 2, '¬Enviar firmada', 3, '¬Firma la petición y la envía al director');
INSERT INTO CatalogBifurcacionDocumento (IdBifurcacion, Nombre) VALUES (6, 'Petición de vacaciones');
