-- Stand-in schema for the two tables that frmEntrada reads, by position, from a SQLite file that
-- the stub OleDb provider opens. Columns the program does not read have placeholder names.
-- Make a database to open with: sqlite3 datos.mcr < stubs/ejemplo.sql
CREATE TABLE Beneficiarios_Internacional (Referencia TEXT, Idioma TEXT, Nombre TEXT, Domicilio TEXT,
  CodigoPostal TEXT, Localidad TEXT, Otro6 TEXT, Otro7 TEXT, Otro8 TEXT, Otro9 TEXT, Otro10 TEXT,
  Email1 TEXT, Email2 TEXT);
CREATE TABLE CuentasBeneficiarios_Internacional (Id INTEGER, Referencia TEXT, Cuenta TEXT, Otro3 TEXT,
  Swift TEXT);
INSERT INTO Beneficiarios_Internacional VALUES
  ('B001', '3', 'Rossi Mario', 'Via Roma 1', '00100', 'Roma', NULL, NULL, NULL, NULL, NULL, 'mario@example.com', NULL),
  ('A002', '1', 'Dupont Anne', 'Rue de Paris 2', '75001', 'Paris', NULL, NULL, NULL, NULL, NULL, NULL, 'anne@example.com');
INSERT INTO CuentasBeneficiarios_Internacional VALUES
  (1, 'B001', 'IT60X0542811101000000123456', NULL, 'BPMOITM1XXX'),
  (2, 'A002', 'FR1420041010050500013M02606', NULL, 'PSSTFRPPXXX'),
  (3, 'A002', '0000000000', NULL, 'PSSTFRPPXXX'),
  (4, 'A002', ' ', NULL, NULL),
  (5, 'A002', 'DE89370400440532013000', NULL, 'COBADEFFXXX'),
  (6, 'A002', 'ES9121000418450200051332', NULL, 'CAIXESBBXXX'),
  (7, 'A002', 'GB29NWBK60161331926819', NULL, 'NWBKZZ2LXXX'),
  (8, 'A002', 'NL91ABNA0417164300', NULL, 'ABNANL2AXXX'),
  (9, 'B001', 'CH9300762011623852957', NULL, NULL);
