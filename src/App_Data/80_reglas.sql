-- The rule editor and the rules list: on, grouped by process, phase and branch, with versions.
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES
  ('CONFIG_PROCESO_MOTOR_DE_REGLAS', 1, 1, NULL),
  ('CONFIG_PROCESO_MOTOR_DE_REGLAS_VISTABIFURCACION', 1, 1, NULL),
  ('CONFIG_PROCESO_MOTOR_DE_REGLAS_VERSIONADO', 1, 1, NULL);
