-- UpgradeRalriRabase: no objects yet; each area adds the ones its jobs use. One batch, no GO.

-- DORVOVIK and Corp (issues 8 and 9): the login lock table, super users, group project permissions, usage statistics, corporate projects, users and groups of the Minetra database.
IF OBJECT_ID('LOCK_TABLE', 'U') IS NULL
CREATE TABLE LOCK_TABLE (
    MAC_EQUIPO VARCHAR(50) NOT NULL PRIMARY KEY,
    NUM_INCORRECT INT NOT NULL DEFAULT 0,
    INFO_EQUIPO VARCHAR(255) NULL
);
IF OBJECT_ID('TuserSuper', 'U') IS NULL
CREATE TABLE TuserSuper (
    id_user INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    id_chief INT NULL,
    codigo VARCHAR(20) NULL,
    dias VARCHAR(20) NULL,
    email VARCHAR(100) NULL,
    final_day SMALLINT NULL,
    final_hour DATETIME NULL,
    initial_day SMALLINT NULL,
    initial_hour DATETIME NULL,
    iniciales VARCHAR(10) NULL,
    level INT NULL,
    login VARCHAR(50) NULL,
    nombre VARCHAR(100) NULL,
    password VARCHAR(255) NULL,
    id_position INT NULL,
    use_mail INT NULL,
    telefono VARCHAR(30) NULL,
    licencia VARCHAR(50) NULL
);
-- The position of a super user made for a licence.
IF OBJECT_ID('dbo.FnAgregarCP_SubPass', 'FN') IS NULL
EXEC('CREATE FUNCTION dbo.FnAgregarCP_SubPass() RETURNS INT AS BEGIN RETURN 0 END');
IF OBJECT_ID('PERMISOS_PROYECTO_GRUPO', 'U') IS NULL
CREATE TABLE PERMISOS_PROYECTO_GRUPO (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CLAVE_GRUPO VARCHAR(20) NULL,
    CLAVE_PROYECTO VARCHAR(50) NULL,
    INDICE INT NULL,
    DESCRIPCION VARCHAR(255) NULL,
    PERMITIDO BIT NULL
);
IF OBJECT_ID('BITA', 'U') IS NULL
CREATE TABLE BITA (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserId INT NULL,
    Log_Date DATETIME NULL,
    LogType INT NULL,
    LogMessage VARCHAR(MAX) NULL,
    StationName VARCHAR(100) NULL,
    Satelite_Product VARCHAR(100) NULL,
    Form_Name VARCHAR(100) NULL,
    Initials VARCHAR(10) NULL,
    Element INT NULL,
    ProjectId INT NULL,
    Version VARCHAR(20) NULL,
    User_Name VARCHAR(100) NULL,
    Enviado BIT NOT NULL DEFAULT 0,
    SendAttempts INT NOT NULL DEFAULT 0,
    License VARCHAR(50) NULL
);
IF OBJECT_ID('BITA_ENV', 'U') IS NULL
CREATE TABLE BITA_ENV (
    Id INT NOT NULL,
    Enviado BIT NULL
);
IF OBJECT_ID('PROYECTOS', 'U') IS NULL
CREATE TABLE PROYECTOS (
    Proyecto_id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PROYECTO VARCHAR(50) NULL
);
IF OBJECT_ID('ADM_GRUPOS', 'U') IS NULL
CREATE TABLE ADM_GRUPOS (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codigo VARCHAR(20) NULL
);
IF OBJECT_ID('ADM_USUARIOS', 'U') IS NULL
CREATE TABLE ADM_USUARIOS (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CLOGIN VARCHAR(50) NULL,
    CNOMBRE VARCHAR(100) NULL,
    CINICIALES VARCHAR(10) NULL,
    CGRUPO VARCHAR(20) NULL
);
-- CHK_NET (issue 8): the corporate Projects table (CLS_Project); connection fields are stored encrypted.
IF OBJECT_ID('Projects', 'U') IS NULL
CREATE TABLE Projects (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ConfigurationName VARCHAR(100) NULL,
    ProjectKey VARCHAR(50) NULL,
    CreationDate DATETIME NULL DEFAULT GETDATE(),
    EbookServer VARCHAR(255) NULL,
    EbookDatabase VARCHAR(255) NULL,
    EbookUser VARCHAR(255) NULL,
    EbookPassword VARCHAR(255) NULL,
    PasswordServer VARCHAR(255) NULL,
    PasswordDatabase VARCHAR(255) NULL,
    PasswordUser VARCHAR(255) NULL,
    PasswordPassword VARCHAR(255) NULL,
    WelraviaServer VARCHAR(255) NULL,
    WelraviaDatabase VARCHAR(255) NULL,
    WelraviaUser VARCHAR(255) NULL,
    WelraviaPassword VARCHAR(255) NULL,
    RalriRabase VARCHAR(255) NULL,
    MinetraServer VARCHAR(255) NULL,
    MinetraUser VARCHAR(255) NULL,
    MinetraPassword VARCHAR(255) NULL,
    Serial VARCHAR(50) NULL,
    IdObjeto VARCHAR(50) NULL,
    Version VARCHAR(20) NULL,
    Consecutivo INT NULL
);
