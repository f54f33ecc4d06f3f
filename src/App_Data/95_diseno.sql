-- The form designer: a form's layout (R responsive, PA positioned) and where each field stands in PA.
ALTER TABLE Formulario ADD COLUMN Disposicion TEXT DEFAULT 'R';
ALTER TABLE FormularioCampo ADD COLUMN X INTEGER DEFAULT 0;
ALTER TABLE FormularioCampo ADD COLUMN Y INTEGER DEFAULT 0;
ALTER TABLE FormularioCampo ADD COLUMN Ancho INTEGER DEFAULT 0;
INSERT OR REPLACE INTO Opcion (Clave, Visible, Habilitado, Valor) VALUES ('CONFIG_DESARROLLO', 1, 1, NULL);
