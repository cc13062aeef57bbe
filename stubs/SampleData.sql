-- Sample rows for the SQL Server stand-in, applied after the schema of FenroDex/sql.
-- Sign in as admin with the password fenrodex: the salt and hash are what
-- CryptoUtils.ComputeHash gives for it (PBKDF2-SHA1, 10101 iterations, 24 bytes each).
INSERT INTO PERFILES_GRUPOS (Nombre) VALUES ('Administradores');
INSERT INTO PERFILES_DEPARTAMENTOS (NombreDepartamento, DescripcionDepartamento) VALUES ('Contabilidad', 'Recupera los cargos con factura');
INSERT INTO PERFILES_USUARIOS (Usuario, PasswordSalt, PasswordHash, IdDepartamento)
VALUES ('admin', 0x8169E0600CBBA0785E819466CD5CA74A347C53B1DF532233, 0x76983A2D6817E8FDA0A5AB1CA945A3E3EFEE3A887B09F8D4, 1);
INSERT INTO PERFILES_USUARIOS_GRUPOS (IdUsuario, IdGrupo) VALUES (1, 1);
INSERT INTO PERFILES_MIS_PERFILES (NombrePerfil, Descripcion, CreadoPor) VALUES ('Tarjetas', 'Cargos de tarjeta por cliente', 1);
INSERT INTO PERFILES_CATS (IdPerfil, Codigo, Descripcion, [Column]) VALUES (1, 'CAT3', 'Cliente', 'CAT3');
INSERT INTO PERFILES_PAYIDS (CatId, PayIdCode, Recuperacion, Responsable, MetodoRecuperacion, TipoTolerancia, ToleranciaAbajo, ToleranciaArriba)
VALUES (1, 'CLIENTE01', 'SI', 1, 'MANUAL', 'PORCENTAJE', 5.00, 5.00);
