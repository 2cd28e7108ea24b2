-- The sample pharmacy's database, for the SQL Server stand-in (SqlServer/Program.vb).
CREATE TABLE Parametro (IdEntorno TEXT, IdParametro TEXT, Valor TEXT);
INSERT INTO Parametro VALUES ('Datos Farmacia', 'FarmaciaNombre', 'Farmacia Ejemplo Pérez');
INSERT INTO Parametro VALUES ('Datos Farmacia', 'FarmaciaNif', 'B12345678');
INSERT INTO Parametro VALUES ('Datos Farmacia', 'FarmaciaPoblacion', 'Sabadell');
INSERT INTO Parametro VALUES ('Bot Plus', 'Provincia', '8');
