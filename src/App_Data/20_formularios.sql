-- Forms engine: the form catalogue (each form's fields with their kind, title and storage), the
-- tables the seed forms store their records in, repositories and the audit log.
CREATE TABLE Formulario (Nombre TEXT PRIMARY KEY, Titulo TEXT);
-- Tipo: 1 text, 2 long text, 3 check box. The value lives in Tabla.Columna of the row whose Id is the record id.
CREATE TABLE FormularioCampo (Id INTEGER PRIMARY KEY AUTOINCREMENT, Formulario TEXT NOT NULL REFERENCES Formulario(Nombre), Orden INTEGER DEFAULT 0,
  Nombre TEXT NOT NULL, Titulo TEXT, Tipo INTEGER NOT NULL DEFAULT 1, Tabla TEXT NOT NULL, Columna TEXT NOT NULL, UNIQUE (Formulario, Nombre));
-- Tipo: 3 = InterfazEstructurasNet. Edicion: 1 read only, 2 direct edition (save button).
-- IdFormulario: a fixed record id; empty takes the page's value= parameter.
CREATE TABLE Repositorio (Id TEXT PRIMARY KEY, Nombre TEXT NOT NULL, TituloExtendido TEXT, Tipo INTEGER NOT NULL, Desarrollo INTEGER DEFAULT 0,
  Oculto INTEGER DEFAULT 0, NBFormulario TEXT, IdFormulario TEXT, Edicion INTEGER DEFAULT 1, Prohibido INTEGER DEFAULT 0, Refresh INTEGER DEFAULT 0);
CREATE TABLE Auditoria (Id INTEGER PRIMARY KEY AUTOINCREMENT, Fecha TEXT, IdContrato INTEGER, Accion INTEGER, Objeto TEXT, IdObjeto TEXT, Descripcion TEXT, Nivel INTEGER);

CREATE TABLE PanelControl (Id INTEGER PRIMARY KEY AUTOINCREMENT, Titular TEXT, Avisos TEXT);
CREATE TABLE PanelTecnico (Id INTEGER PRIMARY KEY AUTOINCREMENT, Guardia TEXT);
CREATE TABLE Cliente (Id INTEGER PRIMARY KEY AUTOINCREMENT, Nombre TEXT, Telefono TEXT, Activo TEXT, Notas TEXT);
CREATE TABLE Empresa (Id INTEGER PRIMARY KEY AUTOINCREMENT, RazonSocial TEXT, Direccion TEXT);

INSERT INTO Formulario (Nombre, Titulo) VALUES
  ('panelcontrol.general', '¬Panel de control'), ('panelcontrol.tecnico', '¬Panel técnico'),
  ('ficha.cliente', '¬Ficha de cliente'), ('ficha.empresa', '¬Datos de la empresa');
INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna) VALUES
  ('panelcontrol.general', 1, 'titular', '¬Titular', 1, 'PanelControl', 'Titular'),
  ('panelcontrol.general', 2, 'avisos', '¬Avisos', 2, 'PanelControl', 'Avisos'),
  ('panelcontrol.tecnico', 1, 'guardia', '¬Guardia de la semana', 1, 'PanelTecnico', 'Guardia'),
  ('ficha.cliente', 1, 'nombre', '¬Nombre', 1, 'Cliente', 'Nombre'),
  ('ficha.cliente', 2, 'telefono', '¬Teléfono', 1, 'Cliente', 'Telefono'),
  ('ficha.cliente', 3, 'activo', '¬Activo', 3, 'Cliente', 'Activo'),
  ('ficha.cliente', 4, 'notas', '¬Notas', 2, 'Cliente', 'Notas'),
  ('ficha.empresa', 1, 'razonsocial', '¬Razón social', 1, 'Empresa', 'RazonSocial'),
  ('ficha.empresa', 2, 'direccion', '¬Dirección', 2, 'Empresa', 'Direccion');
INSERT INTO PanelControl (Id, Titular, Avisos) VALUES (1, 'Bienvenido a la agenda de trabajo', 'Revise sus actividades pendientes');
INSERT INTO PanelTecnico (Id, Guardia) VALUES (1, 'Equipo de sistemas');
INSERT INTO Cliente (Id, Nombre, Telefono, Activo, Notas) VALUES
  (1, 'Talleres Norte', '600111222', '1', 'Cliente desde 2019'), (2, 'Ferretería Sur', '600333444', '0', NULL), (3, 'Viveros Este', '600555666', '1', NULL);
INSERT INTO Empresa (Id, RazonSocial, Direccion) VALUES (1, 'Empresa de ejemplo S.L.', 'Calle Mayor 1');
-- The technical post opens its own start panel.
UPDATE Puesto SET PanelDeControl = 'panelcontrol.tecnico' WHERE Id = 3;

INSERT INTO Repositorio (Id, Nombre, TituloExtendido, Tipo, Desarrollo, Oculto, NBFormulario, IdFormulario, Edicion, Prohibido, Refresh) VALUES
  ('1', '¬Clientes', '¬Ficha de clientes', 3, 0, 0, 'ficha.cliente', NULL, 2, 0, 1),
  ('2', '¬Empresa', NULL, 3, 0, 1, 'ficha.empresa', '1', 2, 0, 1),
  ('3', '¬Consulta de clientes', NULL, 3, 0, 0, 'ficha.cliente', NULL, 1, 0, 0);

INSERT INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES ('BOTON_REFRESCAR_REPOSITORIO', 1, 1, NULL);
