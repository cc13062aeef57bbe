-- Database FENRODEX (connection string FenroDex).

CREATE TABLE pagoaAasientocontable (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ID_CONTABILIDAD nvarchar(20) NULL,
    asiento nvarchar(20) NULL,
    referencia nvarchar(20) NULL,
    archivo nvarchar(20) NULL,
    facturaUUID nvarchar(50) NULL,
    RFC nvarchar(20) NULL
);

CREATE TABLE Airports (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(3) NULL,
    Name nvarchar(100) NULL
);
