-- The print / preview view: an item's contact people, and the single-use tokens that deftk.aspx spends.
CREATE TABLE AgendaContacto (Id INTEGER PRIMARY KEY AUTOINCREMENT, IdAgenda INTEGER NOT NULL REFERENCES Agenda(Id) ON DELETE CASCADE, Nombre TEXT, Puesto TEXT,
  Telefono TEXT, Movil TEXT, Fax TEXT, eMail TEXT, Direccion TEXT);
CREATE TABLE Token (Token TEXT PRIMARY KEY, IdContrato TEXT NOT NULL, Autenticacion INTEGER DEFAULT 0, Usos INTEGER DEFAULT 1, Caduca TEXT, Accion TEXT);
INSERT INTO AgendaContacto (IdAgenda, Nombre, Puesto, Telefono, eMail, Direccion) VALUES
  (1001, 'Marta Ruiz', 'Jefa de flota', '600 111 222', 'marta.ruiz@talleresnorte.test', 'Polígono Norte, 12');
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('AGENDA_CONTACTOS', 1, 1, NULL),
  ('VISTA_PREVIA_FORMULARIO', 1, 1, NULL);
