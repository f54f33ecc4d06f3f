-- The activity / process page (WFProceso): agenda columns, the process catalogue (phases, branches,
-- roles, buttons, consult forms), the running processes, answers, files, macros, and the options
-- the page reads.
ALTER TABLE Agenda ADD COLUMN IdActividad TEXT;
ALTER TABLE Agenda ADD COLUMN IdCliente INTEGER;
ALTER TABLE Agenda ADD COLUMN Modo INTEGER DEFAULT 0;
ALTER TABLE Agenda ADD COLUMN IdAnterior INTEGER;
-- When the item was last stored (yyyy-MM-dd HH:mm:ss): the concurrent-change check compares it.
ALTER TABLE Agenda ADD COLUMN FechaActualizacion TEXT;
ALTER TABLE AgendaTrabajo ADD COLUMN FUltAcc TEXT;
ALTER TABLE Empleado ADD COLUMN TimeZone TEXT;
-- Minutos: a new item's duration. Formulario: the kind's own form over the item's row.
ALTER TABLE CatalogAgenda ADD COLUMN Minutos INTEGER DEFAULT 0;
ALTER TABLE CatalogAgenda ADD COLUMN Formulario TEXT;
ALTER TABLE CatalogProceso ADD COLUMN DiasPlazo INTEGER DEFAULT 30;
-- IdRol: the role (CatalogRol) whose contracts get the phase.
ALTER TABLE CatalogFase ADD COLUMN Formulario TEXT;
ALTER TABLE CatalogFase ADD COLUMN SoloLectura INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN AvanceObligatorio INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN EsFinal INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN TipoFinal INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN Porcentaje INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN DiasPlazo INTEGER DEFAULT 0;
ALTER TABLE CatalogFase ADD COLUMN IdRol INTEGER;
ALTER TABLE Proceso ADD COLUMN FechaFase TEXT;
ALTER TABLE Proceso ADD COLUMN FechaFin TEXT;
ALTER TABLE Proceso ADD COLUMN FechaCaducidad TEXT;

-- ModoTransaccion: 0 none, 1 close in results, 2 close after the action, 3 open before the action.
-- Accion: SQL run with @p0 = the item's id; the rows it returns (TipoFuncion 1 message, 2 URL,
-- 3 agenda id, 4 stop; Valor) are the result functions.
CREATE TABLE CatalogBifurcacion (Id INTEGER PRIMARY KEY, CatalogFaseId INTEGER NOT NULL REFERENCES CatalogFase(Id), CatalogFaseDestinoId INTEGER NOT NULL REFERENCES CatalogFase(Id),
  Texto TEXT NOT NULL, Orden INTEGER DEFAULT 0, Visible INTEGER DEFAULT 1, MsjAyuda TEXT, Msjconfirm TEXT, MsjOK TEXT, ConfirmarAvanceFase INTEGER DEFAULT 0,
  OmitirValidacion INTEGER DEFAULT 0, ComentarioObligatorio INTEGER DEFAULT 0, DescRespuesta TEXT, SalirEnAvanceFase INTEGER DEFAULT 0, ModoTransaccion INTEGER DEFAULT 0,
  Formulario TEXT, FormularioSoloLectura INTEGER DEFAULT 0, Accion TEXT, ValidarCampo TEXT, ValidarMensaje TEXT);
CREATE TABLE CatalogFormularioConsulta (Id INTEGER PRIMARY KEY AUTOINCREMENT, CatalogFaseId INTEGER, IdBifurcacion INTEGER, Formulario TEXT NOT NULL);
-- Tipo: 1 fixed contracts, 2-4 one of them is picked by who advances into the phase.
CREATE TABLE CatalogRol (Id INTEGER PRIMARY KEY, Nombre TEXT NOT NULL, Tipo INTEGER DEFAULT 1);
CREATE TABLE CatalogRolContrato (IdRol INTEGER NOT NULL REFERENCES CatalogRol(Id), ContratoId INTEGER NOT NULL REFERENCES Contrato(Id));
-- Buttons of a phase (CatalogFaseId) or of an agenda kind (TipoAgenda); with neither, of every item.
-- Grupo: 101 section tab, 102 toolbar control, 103 branch bar. IdTipo: the predefined button
-- (cCatalogProcesoBoton.eBotonPredefinido) or, from 1000 on, a custom action (Accion).
-- Seccion: where it goes in the left layout (0 default).
CREATE TABLE CatalogBoton (Id INTEGER PRIMARY KEY AUTOINCREMENT, CatalogFaseId INTEGER, TipoAgenda INTEGER, IdTipo INTEGER NOT NULL, Grupo INTEGER NOT NULL,
  Seccion INTEGER DEFAULT 0, Orden INTEGER DEFAULT 0, Titulo TEXT, Tooltip TEXT, Msjconfirm TEXT, Asincrono INTEGER DEFAULT 0, Accion TEXT);
-- Who holds a process's current phase.
CREATE TABLE ProcesoContrato (Id INTEGER PRIMARY KEY AUTOINCREMENT, IdAgenda INTEGER NOT NULL, ContratoId INTEGER NOT NULL);
CREATE TABLE ProcesoHistorico (Id INTEGER PRIMARY KEY AUTOINCREMENT, IdAgenda INTEGER NOT NULL, CatalogFaseId INTEGER, CatalogFaseDestinoId INTEGER, IdBifurcacion INTEGER,
  ContratoId INTEGER, Fecha TEXT);
CREATE TABLE AgendaRespuesta (Id INTEGER PRIMARY KEY AUTOINCREMENT, IdAgenda INTEGER NOT NULL, IdFase INTEGER, ContratoId INTEGER, Fecha TEXT, Texto TEXT);
CREATE TABLE AgendaArchivo (Id INTEGER PRIMARY KEY AUTOINCREMENT, IdAgenda INTEGER NOT NULL, Nombre TEXT, Descripcion TEXT, IdContrato INTEGER, Tamano INTEGER, Fecha TEXT, Contenido BLOB);
CREATE TABLE MacroAgenda (Id INTEGER PRIMARY KEY, IdActividad TEXT, IdCliente INTEGER, IdProyecto INTEGER, Modo INTEGER DEFAULT 0, Asunto TEXT);
-- The process forms' data: one row per item, whose Id is the agenda id.
CREATE TABLE ProcesoDatos (Id INTEGER PRIMARY KEY, Desde TEXT, Hasta TEXT, Dias TEXT, Motivo TEXT, Conforme TEXT, Aprobado TEXT, Observaciones TEXT, Dictamen TEXT,
  Resolucion TEXT, RazonSocial TEXT, CIF TEXT);

-- Business rules (the rule editor's model): each rule runs at its moment (1 on answering, 2 after
-- the validation, 3 before the advance's notice, 4 with the next phase's roles, 5 after the
-- advance) for the branches it is linked to, over the item's row of its data source; TipoRegla 1
-- assigns the result, 2 adds it. Conditions: Campo Operador (=, <>, >, <, >=, <=, vacio, novacio,
-- contiene) Valor; TipoResultado 1 goes on to the child conditions, 0 gives Resultado and Dictamen.
CREATE TABLE REGLA (ID INTEGER PRIMARY KEY, Nombre TEXT NOT NULL, Descripcion TEXT, Estado INTEGER DEFAULT 1, Orden INTEGER DEFAULT 0, TipoRegla INTEGER DEFAULT 1,
  MomentoEjecucion INTEGER DEFAULT 1, IdCatalogProceso INTEGER, OrigenDeDatosNB TEXT, ObjetoResultadoNB TEXT, ObjetoDictamenNB TEXT);
CREATE TABLE REGLA_VERSION (Id INTEGER PRIMARY KEY, IdRegla INTEGER NOT NULL REFERENCES REGLA(ID), Nombre TEXT, EnUso INTEGER DEFAULT 0, FCreacion TEXT, FIni TEXT, FFin TEXT);
CREATE TABLE REGLA_CONDICION (Id INTEGER PRIMARY KEY, IdVersion INTEGER NOT NULL REFERENCES REGLA_VERSION(Id), IdPadre INTEGER, Orden INTEGER DEFAULT 0, TipoResultado INTEGER DEFAULT 0,
  Campo TEXT, Operador TEXT, Valor TEXT, Resultado TEXT, Dictamen TEXT);
CREATE TABLE REGLA_APLICACION (IdRegla INTEGER NOT NULL REFERENCES REGLA(ID), IdRespuesta INTEGER NOT NULL REFERENCES CatalogBifurcacion(Id));
-- The data sources a process's rules may read and write: a table whose row Id is the item's id.
CREATE TABLE REGLA_ORIGENDATOS (Nombre TEXT PRIMARY KEY, Titulo TEXT, Tipo INTEGER DEFAULT 0, IdCatalogProceso INTEGER, Tabla TEXT NOT NULL);

INSERT INTO Formulario (Nombre, Titulo) VALUES
  ('agenda.datos', '¬Datos de la actividad'),
  ('vacaciones.peticion', '¬Petición de vacaciones'), ('vacaciones.aprobacion', '¬Aprobación'), ('vacaciones.resolucion', '¬Resolución'),
  ('cliente.datos', '¬Datos del cliente'), ('cliente.validacion', '¬Validación');
INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna) VALUES
  ('agenda.datos', 1, 'descripcion', '¬Descripción', 2, 'Agenda', 'Descripcion'),
  ('vacaciones.peticion', 1, 'desde', '¬Desde', 1, 'ProcesoDatos', 'Desde'),
  ('vacaciones.peticion', 2, 'hasta', '¬Hasta', 1, 'ProcesoDatos', 'Hasta'),
  ('vacaciones.peticion', 3, 'dias', '¬Días', 1, 'ProcesoDatos', 'Dias'),
  ('vacaciones.peticion', 4, 'motivo', '¬Motivo', 2, 'ProcesoDatos', 'Motivo'),
  ('vacaciones.resolucion', 1, 'resolucion', '¬Resolución', 2, 'ProcesoDatos', 'Resolucion'),
  ('vacaciones.aprobacion', 1, 'aprobado', '¬Aprobado', 3, 'ProcesoDatos', 'Aprobado'),
  ('vacaciones.aprobacion', 2, 'observaciones', '¬Observaciones', 2, 'ProcesoDatos', 'Observaciones'),
  ('cliente.datos', 1, 'razonsocial', '¬Razón social', 1, 'ProcesoDatos', 'RazonSocial'),
  ('cliente.datos', 2, 'cif', '¬CIF', 1, 'ProcesoDatos', 'CIF'),
  ('cliente.validacion', 1, 'observaciones', '¬Observaciones', 2, 'ProcesoDatos', 'Observaciones');

UPDATE CatalogAgenda SET Formulario = 'agenda.datos' WHERE Tipo <> 5;
UPDATE CatalogAgenda SET Minutos = 60 WHERE Tipo IN (1, 3);
UPDATE CatalogAgenda SET Minutos = 15 WHERE Tipo = 4;
UPDATE CatalogAgenda SET Minutos = 120 WHERE Tipo = 6;

-- Vacations: Petición (ana's) → Aprobación (held by the director, role 1) → Registrado (final).
-- Sending a request of more than 15 days is refused by a rule; approving is done from a form of its
-- own and records the verdict; rejecting asks for a comment.
-- Client registration: Datos → Validación (its holder is picked by who sends it; the CIF is
-- required) → Alta (final; validating tells the user and goes to the clients' repository).
UPDATE CatalogFase SET Formulario = 'vacaciones.peticion', Porcentaje = 0, DiasPlazo = 5 WHERE Id = 1;
UPDATE CatalogFase SET Formulario = 'vacaciones.aprobacion', Porcentaje = 50, DiasPlazo = 3, IdRol = 1 WHERE Id = 2;
UPDATE CatalogFase SET Formulario = 'vacaciones.peticion', SoloLectura = 1, EsFinal = 1, TipoFinal = 1, Porcentaje = 100 WHERE Id = 3;
UPDATE CatalogFase SET Formulario = 'cliente.datos', Porcentaje = 0 WHERE Id = 4;
UPDATE CatalogFase SET Formulario = 'cliente.validacion', Porcentaje = 50, IdRol = 2 WHERE Id = 5;
INSERT INTO CatalogFase (Id, CatalogProcesoId, Nombre, Orden, Formulario, SoloLectura, EsFinal, TipoFinal, Porcentaje) VALUES (6, 2, 'Alta', 3, 'cliente.datos', 1, 1, 1, 100);
INSERT INTO CatalogRol (Id, Nombre, Tipo) VALUES (1, '¬Dirección', 1), (2, '¬Validación de clientes', 2);
INSERT INTO CatalogRolContrato (IdRol, ContratoId) VALUES (1, 1), (2, 1), (2, 3);
INSERT INTO CatalogBifurcacion (Id, CatalogFaseId, CatalogFaseDestinoId, Texto, Orden, MsjAyuda, MsjOK, ValidarCampo, ValidarMensaje) VALUES
  (1, 1, 2, '¬Enviar a aprobación', 1, '¬Envía la petición al director', '¬La petición se ha enviado a aprobación', 'Conforme', '¬No se pueden pedir más de 15 días seguidos'),
  (2, 2, 3, '¬Aprobar', 1, NULL, '¬La petición ha quedado aprobada', NULL, NULL),
  (3, 4, 5, '¬Enviar a validar', 1, NULL, NULL, 'CIF', '¬Falta el CIF del cliente');
UPDATE CatalogBifurcacion SET Formulario = 'vacaciones.resolucion' WHERE Id = 2;
INSERT INTO CatalogBifurcacion (Id, CatalogFaseId, CatalogFaseDestinoId, Texto, Orden, ComentarioObligatorio, DescRespuesta) VALUES
  (4, 2, 1, '¬Rechazar', 2, 1, '¬Indique el motivo del rechazo');
INSERT INTO CatalogBifurcacion (Id, CatalogFaseId, CatalogFaseDestinoId, Texto, Orden, ModoTransaccion, Accion) VALUES
  (5, 5, 6, '¬Validar', 1, 1, 'SELECT 1 AS TipoFuncion, ''¬Cliente dado de alta'' AS Valor UNION ALL SELECT 2, ''./WFInicioform.aspx?id=1''');
INSERT INTO REGLA_ORIGENDATOS (Nombre, Titulo, Tipo, IdCatalogProceso, Tabla) VALUES ('vacaciones', '¬Datos de la petición', 0, 1, 'ProcesoDatos');
INSERT INTO REGLA (ID, Nombre, Descripcion, Estado, Orden, TipoRegla, MomentoEjecucion, IdCatalogProceso, OrigenDeDatosNB, ObjetoResultadoNB, ObjetoDictamenNB) VALUES
  (1, 'Máximo de días', 'Más de 15 días seguidos no se aceptan', 1, 1, 1, 1, 1, 'vacaciones', 'Conforme', NULL),
  (2, 'Dictamen de la aprobación', 'Al aprobar se marca como aprobada', 1, 2, 1, 2, 1, 'vacaciones', 'Aprobado', 'Dictamen');
INSERT INTO REGLA_VERSION (Id, IdRegla, Nombre, EnUso, FCreacion) VALUES (1, 1, 'Version.1', 0, '2024-01-01 00:00:00'), (2, 2, 'Version.1', 0, '2024-01-01 00:00:00');
INSERT INTO REGLA_CONDICION (Id, IdVersion, IdPadre, Orden, TipoResultado, Campo, Operador, Valor, Resultado, Dictamen) VALUES
  (1, 1, NULL, 1, 0, 'Dias', '>', '15', '', NULL),
  (2, 1, NULL, 2, 0, NULL, NULL, NULL, '1', NULL),
  (3, 2, NULL, 1, 0, NULL, NULL, NULL, '1', '¬Aprobada por dirección');
INSERT INTO REGLA_APLICACION (IdRegla, IdRespuesta) VALUES (1, 1), (2, 2);
INSERT INTO CatalogFormularioConsulta (CatalogFaseId, Formulario) VALUES (2, 'vacaciones.peticion');

-- Buttons of every item: the section tabs and the toolbar.
INSERT INTO CatalogBoton (IdTipo, Grupo, Orden, Titulo, Tooltip) VALUES
  (30, 101, 1, '¬Proceso', '¬Formulario de la fase'),
  (31, 101, 1, '¬Datos', '¬Datos de la actividad'),
  (32, 101, 2, '¬Fases', '¬Histórico de fases'),
  (33, 101, 3, '¬Participantes', '¬Participantes'),
  (36, 101, 4, '¬Respuestas', '¬Respuestas'),
  (2, 102, 1, '¬Guardar', '¬Guardar los cambios'),
  (1, 102, 2, '¬Guardar y salir', '¬Guardar los cambios y salir'),
  (3, 102, 3, '¬Refrescar', '¬Descartar los cambios'),
  (4, 102, 4, '¬Eliminar', '¬Eliminar la actividad'),
  (5, 102, 5, '¬Cerrar', '¬Cerrar sin guardar'),
  (6, 102, 6, '¬Imprimir', '¬Imprimir');

INSERT INTO MacroAgenda (Id, IdActividad, IdCliente, IdProyecto, Modo, Asunto) VALUES (1, NULL, 1, 1, 0, 'Envío de documentación a Talleres Norte');

-- The seed process (agenda 1005): ana's vacation request, in its first phase.
UPDATE Proceso SET FechaFase = '2024-03-06 12:00:00', FechaCaducidad = '2099-12-31 00:00:00' WHERE IdAgenda = 1005;
UPDATE Agenda SET IdProyecto = 2 WHERE Id = 1005;
INSERT INTO ProcesoContrato (IdAgenda, ContratoId) VALUES (1005, 2);
INSERT INTO ProcesoDatos (Id, Desde, Hasta, Dias, Motivo) VALUES (1005, '01/08/2024', '15/08/2024', '15', 'Vacaciones de verano');
-- A client registration waiting for its validation (held by ana).
INSERT INTO Agenda (Id, Tipo, Fecha, Minutos, Asunto, IdCreador, IdProyecto, FNew, FUltAcc) VALUES (1020, 5, '2024-05-10 10:00:00', 0, 'Alta de Viveros Este', 2, 2, '2024-05-10 10:00:00', '202405101000');
INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Modo, Visto, IdContratoQuienIncorpora, CuandoIncorpora) VALUES (1020, 2, 0, 0, 2, '2024-05-10 10:00:00');
INSERT INTO Proceso (IdAgenda, CatalogProcesoId, CatalogFaseId, FechaInicio, FechaFase, FechaCaducidad) VALUES (1020, 2, 5, '2024-05-10 10:00:00', '2024-05-10 10:00:00', '2099-12-31 00:00:00');
INSERT INTO ProcesoContrato (IdAgenda, ContratoId) VALUES (1020, 2);
INSERT INTO ProcesoDatos (Id, RazonSocial, CIF) VALUES (1020, 'Viveros Este S.L.', 'B12345678');
UPDATE Agenda SET FechaActualizacion = FNew;

-- Time zones: the system's, and luis works from Mexico.
UPDATE Empleado SET TimeZone = 'America/Mexico_City' WHERE Id = 3;
INSERT INTO Configuracion (Clave, Valor1, Valor2) VALUES
  ('CONFIG_TIMEZONE', NULL, 'Europe/Madrid'),
  ('CONFIG_AGENDA_INCORPORAR_A_AGENDA', NULL, 'never');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('CONFIG_TIMEZONE', 1, 1, NULL),
  ('AGENDA_FECHA_TIMEZONES', 1, 1, NULL),
  ('AGENDA_PARTICIPANTES', 1, 1, NULL),
  ('AGENDA_RESPUESTAS', 1, 1, NULL),
  ('AGENDA_PROCESO_FASES', 1, 1, NULL),
  ('AGENDA_PROCESO_FORMULARIOSCONSULTA', 1, 1, NULL),
  ('AGENDA_SEGUIMIENTO', 1, 1, NULL),
  ('AGENDA_ELIMINAR', 1, 1, NULL),
  ('AGENDA_REFRESCAR', 1, 1, NULL),
  ('AGENDA_IMPRIMIR', 1, 1, NULL),
  ('AGENDA_ALERT_GUARDAR', 1, 1, NULL),
  ('AGENDA_ALERT_AVANZARFASE', 1, 1, NULL),
  ('AGENDA_CONTADOR_PARTICIPANTES', 1, 1, NULL),
  ('AGENDA_CONTADOR_RESPUESTAS', 1, 1, NULL),
  ('AGENDA_CONTADOR_FASES', 1, 1, NULL),
  ('CONFIG_PROCESO_USAR_TRANSACCIONES', 1, 1, NULL);
-- Sections in side tabs, with the process's progress knob.
INSERT INTO Configuracion (Clave, Valor1, Valor2) VALUES ('CONFIG_PROCESO_SECCIONES_POSICION', NULL, 'TabLateral');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES ('AGENDA_PROCESO_PROGRESO', 1, 1, NULL);
