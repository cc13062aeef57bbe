-- Database PERFILES (connection string PerfilesEntities).

CREATE TABLE PERFILES_DEPARTAMENTOS (
    IdDepartamento int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NombreDepartamento varchar(100) NULL,
    DescripcionDepartamento varchar(250) NULL
);

CREATE TABLE PERFILES_GRUPOS (
    IdGrupo int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre varchar(100) NULL
);

CREATE TABLE PERFILES_MODULOS (
    IdModulo int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre varchar(100) NULL,
    Descripcion varchar(250) NULL
);

CREATE TABLE PERFILES_USUARIOS (
    IdUsuario int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Usuario varchar(50) NULL,
    PasswordSalt varbinary(64) NULL,
    PasswordHash varbinary(64) NULL,
    IdDepartamento int NULL
);

CREATE TABLE PERFILES_USUARIOS_GRUPOS (
    IdUsuario int NOT NULL,
    IdGrupo int NOT NULL,
    PRIMARY KEY (IdUsuario, IdGrupo)
);

CREATE TABLE PERFILES_PERMISOS (
    IdPermiso int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdGrupo int NOT NULL,
    IdModulo int NOT NULL
);

CREATE TABLE PERFILES_MIS_PERFILES (
    IdPerfil int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NombrePerfil varchar(100) NULL,
    Descripcion varchar(250) NULL,
    CreadoPor int NOT NULL
);

CREATE TABLE PERFILES_CATS (
    CatId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdPerfil int NOT NULL,
    Codigo varchar(50) NULL,
    Descripcion varchar(250) NULL,
    [Column] varchar(50) NULL
);

CREATE TABLE PERFILES_PAYIDS (
    IdPayId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CatId int NOT NULL,
    PayIdCode varchar(50) NULL,
    Recuperacion varchar(50) NULL,
    Responsable int NOT NULL,
    MetodoRecuperacion varchar(50) NULL,
    TipoTolerancia varchar(20) NULL,
    ToleranciaAbajo decimal(18,2) NOT NULL,
    ToleranciaArriba decimal(18,2) NOT NULL
);
