-- The directory lookup (WFgesus): the directory (stubs/ldap, Debian's slapd on loopback port 3890),
-- its search form, the search that makes its filter from the form, the properties listed, and the
-- action that adds the person picked as an employee with a contract.
CREATE TABLE LdapBusqueda (Id INTEGER PRIMARY KEY, Apellido TEXT);
INSERT INTO LdapBusqueda (Id) VALUES (1), (2), (3);
INSERT INTO Formulario (Nombre, Titulo) VALUES ('directorio.busqueda', '¬Buscar en el directorio');
INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna) VALUES ('directorio.busqueda', 1, 'apellido', '¬Apellidos', 1, 'LdapBusqueda', 'Apellido');
INSERT INTO Repositorio (Id, Nombre, TituloExtendido, Tipo, Oculto) VALUES ('6', '¬Directorio', '¬Alta de usuarios desde el directorio', 4, 0);
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('LDAPPLAN_CONEXION', 1, 1, 'host=127.0.0.1;port=3890;base=ou=personas,dc=intranet,dc=local'),
  ('LDAPPLAN_FORMULARIO_BUSQUEDA', 1, 1, 'directorio.busqueda'),
  ('LDAPPLAN_LIMITE_RESULTADOS', 1, 1, '10'),
  ('LDAPPLAN_SQL_PARA_BUSQUEDA', 1, 1, 'SELECT CASE WHEN trim([@FRM!apellido]) = '''' THEN '''' ELSE ''(&(objectClass=inetOrgPerson)(sn='' || trim([@FRM!apellido]) || ''*))'' END'),
  ('LDAPPLAN_LISTA_PROPIEDADES', 1, 1, 'uid=¬Usuario|givenName=¬Nombre|sn=¬Apellidos|mail=¬Correo|title=¬Puesto'),
  ('LDAPPLAN_PROPIEDAD_CLAVE', 1, 1, 'uid'),
  ('LDAPPLAN_ACCION_ALTAUSUARIO', 1, 1, 'INSERT INTO Empleado (Nombre, Apellidos, Login, eMail) SELECT [@LDAP!givenName], [@LDAP!sn], [@LDAP!uid], [@LDAP!mail] WHERE NOT EXISTS (SELECT 1 FROM Empleado WHERE Login = [@LDAP!uid]); UPDATE Empleado SET Nombre = [@LDAP!givenName], Apellidos = [@LDAP!sn], eMail = [@LDAP!mail] WHERE Login = [@LDAP!uid]; INSERT INTO Contrato (IdEmpleado, IdArea, Activo) SELECT Id, 1, 1 FROM Empleado e WHERE Login = [@LDAP!uid] AND NOT EXISTS (SELECT 1 FROM Contrato c WHERE c.IdEmpleado = e.Id); SELECT 1 AS TipoFuncion, ''¬Usuario incorporado'' AS Valor'),
  ('LDAPPLAN_TRAZA', 1, 1, '');
