-- Seed data: the plainest set that lets every page run. Logins match stubs/htpasswd.
INSERT INTO Area (Id, Nombre, IdPadre, Nivel) VALUES (1, 'Dirección', NULL, 0), (2, 'Comercial', 1, 1), (3, 'Técnica', 1, 1);
INSERT INTO Puesto (Id, Nombre, PanelDeControl) VALUES (1, 'Director', NULL), (2, 'Comercial', NULL), (3, 'Técnico', NULL);
INSERT INTO Empleado (Id, Nombre, Apellidos, DNI, Login, eMail) VALUES
  (1, 'Admin', 'Sistema', '00000000T', 'admin', 'admin@intranet.local'),
  (2, 'Ana', 'García', '11111111H', 'ana', 'ana@intranet.local'),
  (3, 'Luis', 'Pérez', '22222222J', 'luis', 'luis@intranet.local');
INSERT INTO Contrato (Id, IdEmpleado, IdArea, IdPuesto, Activo, SuperAdministrador) VALUES (1, 1, 1, 1, 1, 1), (2, 2, 2, 2, 1, 0), (3, 3, 3, 3, 1, 0);
INSERT INTO Configuracion (Clave, Valor1, Valor2) VALUES
  ('CONFIG_NOMBRE_DE_APLICACION', NULL, 'Agenda de trabajo'),
  ('CONFIG_PAGINA_DE_INICIO', NULL, './WFInicioform.aspx');
INSERT INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('PRIMERVISTAZO_NEW', 1, 1, NULL),
  ('CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA', 0, 0, NULL),
  ('CONFIG_DESARROLLO', 0, 0, NULL);
INSERT INTO Traduccion (Clave, Idioma, Texto) VALUES ('Nueva Actividad', 'es', 'Nueva actividad'), ('Nuevo envio', 'es', 'Nuevo envío');
-- Types enabled here open their form (WFProceso.aspx?Id=0&TA=..); the others are created at once.
INSERT INTO CatalogAgenda (Tipo, Nombre, Habilitado) VALUES
  (1, '¬Actividad', 0), (2, '¬Envío', 1), (3, '¬Reunión', 1), (4, '¬Llamada', 0), (5, '¬Proceso', 1), (6, '¬Visita', 0);
INSERT INTO CatalogProceso (Id, Nombre, Activo, Descripcion) VALUES
  (1, 'Solicitud de vacaciones', 1, 'Petición, aprobación y registro'),
  (2, 'Alta de cliente', 1, 'Datos del cliente y validación'),
  (3, 'Proceso retirado', 0, NULL);
INSERT INTO CatalogFase (Id, CatalogProcesoId, Nombre, Orden) VALUES
  (1, 1, 'Petición', 1), (2, 1, 'Aprobación', 2), (3, 1, 'Registrado', 3),
  (4, 2, 'Datos', 1), (5, 2, 'Validación', 2);
