-- The organisation chart: area types with the form their areas are edited in, more levels of
-- areas, a filter by type, and the page's settings.
CREATE TABLE AreaTipo (Id INTEGER PRIMARY KEY, Nombre TEXT NOT NULL, Formulario TEXT REFERENCES Formulario(Nombre));
CREATE TABLE AreaFiltro (Id INTEGER PRIMARY KEY, Descripcion TEXT NOT NULL, AreaTipo INTEGER NOT NULL REFERENCES AreaTipo(Id));
CREATE TABLE AreaDatos (Id INTEGER PRIMARY KEY, Responsable TEXT, Ubicacion TEXT);
INSERT INTO Formulario (Nombre, Titulo) VALUES ('area.ficha', '¬Ficha del área');
INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna) VALUES
  ('area.ficha', 1, 'responsable', '¬Responsable', 1, 'AreaDatos', 'Responsable'),
  ('area.ficha', 2, 'ubicacion', '¬Ubicación', 1, 'AreaDatos', 'Ubicacion');
INSERT INTO AreaTipo (Id, Nombre, Formulario) VALUES (1, '¬Departamento', 'area.ficha'), (2, '¬Equipo', 'area.ficha');
INSERT INTO Area (Id, Nombre, IdPadre, Nivel, AreaTipo) VALUES
  (4, 'Ventas Norte', 2, 2, 2), (5, 'Soporte', 3, 2, 1), (6, 'Guardia nocturna', 5, 3, 2), (7, 'Oficina técnica', 3, 2, 1);
UPDATE Area SET AreaTipo = 1 WHERE Id IN (1, 2, 3);
INSERT INTO AreaDatos (Id, Responsable, Ubicacion) VALUES
  (1, 'Admin Sistema', 'Sede central'), (2, 'Ana García', 'Planta 1'), (3, 'Luis Pérez', 'Planta 2'),
  (4, NULL, 'Bilbao'), (5, NULL, 'Planta 2'), (6, NULL, 'Planta 2'), (7, NULL, 'Planta 3');
INSERT INTO AreaFiltro (Id, Descripcion, AreaTipo) VALUES (1, 'Equipos', 2);
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('PAGINA_ORGANIGRAMA', 1, 1, NULL),
  ('ORGANIGRAMA_DESPLEGAR_MI_AREA', 1, 1, NULL);
INSERT OR REPLACE INTO Configuracion (Clave, Valor1, Valor2) VALUES ('ORGANIGRAMA_NIVELES_DESPLEGADOS', NULL, '2');
-- Tree repositories: each level (element) lists its records with its query (the parents' record
-- ids as @p0, @p1…) and edits them in its form (Edicion 1 read only, 2 with Guardar).
ALTER TABLE Repositorio ADD COLUMN NivelExpandir INTEGER DEFAULT 1;
CREATE TABLE RepositorioElemento (Id INTEGER PRIMARY KEY, IdRepositorio TEXT NOT NULL REFERENCES Repositorio(Id), IdPadre INTEGER REFERENCES RepositorioElemento(Id),
  Nivel INTEGER NOT NULL DEFAULT 0, Nombre TEXT, Consulta TEXT NOT NULL, Formulario TEXT REFERENCES Formulario(Nombre), Edicion INTEGER DEFAULT 1);
INSERT INTO Formulario (Nombre, Titulo) VALUES ('ficha.proyecto', '¬Proyecto');
INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna) VALUES ('ficha.proyecto', 1, 'nombre', '¬Nombre', 1, 'Proyecto', 'Nombre');
INSERT INTO Repositorio (Id, Nombre, TituloExtendido, Tipo, Oculto, Edicion, Refresh, NivelExpandir) VALUES
  ('4', '¬Árbol de clientes', '¬Clientes por nombre', 1, 0, 2, 1, 1),
  ('5', '¬Clientes y proyectos', NULL, 2, 1, 2, 1, 0);
INSERT INTO RepositorioElemento (Id, IdRepositorio, IdPadre, Nivel, Nombre, Consulta, Formulario, Edicion) VALUES
  (1, '4', NULL, 0, '¬Cliente', 'SELECT Id, Nombre AS Texto FROM Cliente ORDER BY Nombre', 'ficha.cliente', 2),
  (2, '5', NULL, 0, '¬Cliente', 'SELECT Id, Nombre AS Texto FROM Cliente ORDER BY Nombre', 'ficha.cliente', 1),
  (3, '5', 2, 1, '¬Proyecto', 'SELECT Id, Nombre AS Texto FROM Proyecto WHERE IdCliente = @p0 ORDER BY Nombre', 'ficha.proyecto', 2);
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES ('PAGINA_REPOSITORIO', 1, 1, NULL);
