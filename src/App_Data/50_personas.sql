-- People: the employee selector's groups and favourites, role groups, a former employee, the
-- buttons to add people and to take or hand over a phase, and the options these read.
CREATE TABLE GrupoContrato (Id INTEGER PRIMARY KEY AUTOINCREMENT, Nombre TEXT NOT NULL, IdContrato INTEGER NOT NULL REFERENCES Contrato(Id));
CREATE TABLE GrupoContratoMiembro (IdGrupo INTEGER NOT NULL REFERENCES GrupoContrato(Id), ContratoId INTEGER NOT NULL REFERENCES Contrato(Id));
-- An employee's favourites (the selector's group "0").
CREATE TABLE Favorito (IdContrato INTEGER NOT NULL, ContratoId INTEGER NOT NULL);
CREATE TABLE GrupoRoles (Id INTEGER PRIMARY KEY, Nombre TEXT NOT NULL);
CREATE TABLE GrupoRolesRol (IdGrupo INTEGER NOT NULL REFERENCES GrupoRoles(Id), IdRol INTEGER NOT NULL REFERENCES CatalogRol(Id));

INSERT INTO Empleado (Id, Nombre, Apellidos, DNI, Login, eMail) VALUES (4, 'Marta', 'Ruiz', '33333333P', NULL, 'marta@intranet.local');
INSERT INTO Contrato (Id, IdEmpleado, IdArea, IdPuesto, Activo, SuperAdministrador) VALUES (4, 4, 2, 2, 0, 0);
INSERT INTO GrupoContrato (Id, Nombre, IdContrato) VALUES (1, 'Equipo de flota', 2);
INSERT INTO GrupoContratoMiembro (IdGrupo, ContratoId) VALUES (1, 3);
INSERT INTO Favorito (IdContrato, ContratoId) VALUES (2, 1);
INSERT INTO GrupoRoles (Id, Nombre) VALUES (1, '¬Responsables');
INSERT INTO GrupoRolesRol (IdGrupo, IdRol) VALUES (1, 1), (1, 2);

-- Branch bar: take the phase, hand it over, share it. Participants tab: add a participant or a
-- notified person.
INSERT INTO CatalogBoton (IdTipo, Grupo, Orden, Titulo, Tooltip) VALUES
  (13, 103, 10, '¬Asumir', '¬Asumir el control de la fase'),
  (14, 103, 11, '¬Delegar', '¬Delegar el control de la fase'),
  (15, 103, 12, '¬Añadir delegado', '¬Compartir el control de la fase'),
  (16, 102, 7, '¬Nuevo participante', '¬Añadir un participante'),
  (17, 102, 8, '¬Nuevo notificado', '¬Añadir un notificado');

INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('AGENDA_PARTICIPANTES_NUEVO', 1, 1, NULL),
  ('AGENDA_PARTICIPANTES_HORARIO', 1, 1, NULL),
  ('CONFIG_SELECTOR_DE_EMPLEADOS_ORGANIGRAMA', 1, 1, NULL),
  ('CONFIG_SELECTOR_DE_EMPLEADOS_FAVORITOS', 1, 1, NULL),
  ('CONFIG_SELECTOR_DE_EMPLEADOS_MOSTRARBAJAS', 1, 1, NULL),
  ('SELECTOREMPLEADOS_PUESTO', 1, 1, NULL),
  ('SELECTOREMPLEADOS_AREA', 1, 1, NULL),
  ('CONFIG_PROCESO_AVISO_ASUMIR', 1, 1, NULL),
  ('CONFIG_PROCESO_AVISO_DELEGAR', 1, 1, NULL),
  ('CONFIG_PROCESO_AVISO_ANIADIRDELEGADO', 1, 1, NULL);
