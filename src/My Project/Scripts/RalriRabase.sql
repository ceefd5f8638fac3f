-- Minetra (corporate) database. Makes a new database, brings an older one to this schema, and is harmless on a current one (CreateRalriRabase and UpgradeRalriRabase). One batch, no GO.

-- DORVOVIK and Corp: the login lock table, super users, group project permissions, usage statistics, corporate projects, users and groups of the Minetra database.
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

-- Welravia: the configuration record, also read from the Minetra database.
IF OBJECT_ID('CONFIG99', 'U') IS NULL
CREATE TABLE CONFIG99 (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientName NVARCHAR(150) NULL,
    ClientAddress NVARCHAR(150) NULL,
    RazonSocial NVARCHAR(150) NULL,
    ImageName NVARCHAR(150) NULL,
    Image VARBINARY(MAX) NULL,
    SmtpServer NVARCHAR(100) NULL,
    SmtpPort INT NULL,
    SmtpLogin NVARCHAR(50) NULL,
    SmtpPass NVARCHAR(50) NULL,
    AdministratorEmail NVARCHAR(300) NULL,
    BackupNotification INT NULL,
    BackupNotificationDays INT NULL,
    BackupDirectory NVARCHAR(100) NULL,
    BackupFrecuency INT NULL,
    SmtpSSL BIT NULL,
    LogoFileName NVARCHAR(500) NULL,
    LogoFileData VARBINARY(MAX) NULL,
    IsProxy BIT NULL,
    ProxyServer NVARCHAR(100) NULL,
    ProxyPort INT NULL,
    ProxyDomain NVARCHAR(100) NULL,
    ProxyLogin NVARCHAR(50) NULL,
    ProxyPass NVARCHAR(50) NULL,
    IsTraining BIT NULL,
    LastProductionProjectId INT NULL,
    OptionTypeId INT NULL,
    UserName NVARCHAR(50) NULL,
    CultureFormat NVARCHAR(50) NULL,
    Theme NVARCHAR(100) NULL,
    BitacoraDays INT NULL,
    BitacoraStorage INT NULL,
    SendStatistics BIT NULL,
    SendingMethod NVARCHAR(50) NULL,
    ApiKey NVARCHAR(200) NULL,
    Sender NVARCHAR(100) NULL
);

-- Internal books: processes per module (TAE_PROMODU, read through the view ProcesosModulos under the book's column names) and notification definitions.
IF OBJECT_ID('TAE_PROMODU', 'U') IS NULL
CREATE TABLE TAE_PROMODU (
    Idprmo INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    USUAINCO VARCHAR(10) NULL,
    INPRMODU DATETIME NULL,
    FECHINPR DATETIME NULL,
    CODIPRMO VARCHAR(50) NULL,
    NOMBPRMO VARCHAR(100) NULL,
    DESCPRMO VARCHAR(500) NULL,
    MODUINPR VARCHAR(100) NULL,
    USUAMOCO VARCHAR(10) NULL,
    FECHMOPR DATETIME NULL
);
IF OBJECT_ID('ProcesosModulos', 'V') IS NULL
EXEC('CREATE VIEW ProcesosModulos AS SELECT Idprmo, CODIPRMO AS Code, NOMBPRMO AS Name, DESCPRMO AS Description, MODUINPR AS ModuleName FROM TAE_PROMODU');

IF OBJECT_ID('notificacion', 'U') IS NULL
CREATE TABLE notificacion (
    Id_Notificacion INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    estado_registro INT NULL,
    fecha_creacion DATETIME NULL,
    fecha_actualizacion DATETIME NULL,
    usuario_creacion VARCHAR(10) NULL,
    usuario_actualizacion VARCHAR(10) NULL,
    Accion CHAR(1) NULL,
    Notificacion_Codigo VARCHAR(50) NULL,
    Proceso_Codigo VARCHAR(50) NULL,
    Nombre VARCHAR(100) NULL,
    Descripcion VARCHAR(500) NULL,
    Id_Medio_Envio VARCHAR(20) NULL,
    Plantilla_Envio VARCHAR(100) NULL,
    Variable_Id INT NULL,
    Adjunta_Resultado BIT NULL,
    Campos_Tabla VARCHAR(MAX) NULL,
    Remitente VARCHAR(100) NULL,
    Regla_Envio VARCHAR(MAX) NULL,
    Numero_registros_detalle INT NULL,
    Campos_tabla_detalle VARCHAR(MAX) NULL,
    Campos_agrupacion_tabla_detalle VARCHAR(MAX) NULL
);
IF OBJECT_ID('notificacion_comp', 'U') IS NULL
CREATE TABLE notificacion_comp (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Notificacion_Codigo VARCHAR(50) NULL,
    Accion CHAR(1) NULL,
    usuario_actualizacion VARCHAR(10) NULL
);

-- Satellite products per licence and project (ids numbered per licence and project by the code) and their synchronization log.
IF OBJECT_ID('ProductoSatelite', 'U') IS NULL
CREATE TABLE ProductoSatelite (
    ID INT NOT NULL,
    ProyectoID VARCHAR(50) NULL,
    Licencia VARCHAR(100) NULL,
    Nombre VARCHAR(100) NULL,
    Version VARCHAR(50) NULL,
    Descripcion VARCHAR(500) NULL,
    URL VARCHAR(500) NULL,
    ExeFile VARCHAR(255) NULL,
    Icono VARCHAR(255) NULL,
    FechaExpiracion DATETIME NULL,
    FechaInstalacion DATETIME NULL,
    UltimaActualizacion VARCHAR(100) NULL
);
IF OBJECT_ID('bitacora', 'U') IS NULL
CREATE TABLE bitacora (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    fecha DATETIME NULL,
    fecha_desde DATETIME NULL,
    fecha_hasta DATETIME NULL,
    fecha_validado DATETIME NULL,
    validador VARCHAR(10) NULL,
    compania_id VARCHAR(50) NULL,
    integracion_id VARCHAR(100) NULL,
    cliente_id VARCHAR(50) NULL,
    sistema VARCHAR(100) NULL,
    mensaje VARCHAR(MAX) NULL,
    estado VARCHAR(20) NULL
);

-- Process results and their detail rows (ProcessId is the header's Id).
IF OBJECT_ID('MINETRA_ResultadoProcesos', 'U') IS NULL
CREATE TABLE MINETRA_ResultadoProcesos (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Ownership VARCHAR(10) NULL,
    ExecutionKey VARCHAR(100) NULL,
    ProcessCode VARCHAR(50) NULL,
    Caption VARCHAR(200) NULL,
    Description VARCHAR(MAX) NULL,
    AttachedFiles VARCHAR(MAX) NULL,
    Data0 VARCHAR(500) NULL, Data1 VARCHAR(500) NULL, Data2 VARCHAR(500) NULL, Data3 VARCHAR(500) NULL, Data4 VARCHAR(500) NULL, Data5 VARCHAR(500) NULL, Data6 VARCHAR(500) NULL, Data7 VARCHAR(500) NULL, Data8 VARCHAR(500) NULL, Data9 VARCHAR(500) NULL,
    StartDate DATETIME NULL,
    EndDate DATETIME NULL,
    SuccessExecution BIT NULL,
    ProjectId INT NULL,
    InsertDate DATETIME NULL,
    ModifyUser VARCHAR(10) NULL,
    ModifyDate DATETIME NULL
);
IF OBJECT_ID('MINETRA_ResultadoProcesosDet', 'U') IS NULL
CREATE TABLE MINETRA_ResultadoProcesosDet (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Ownership VARCHAR(10) NULL,
    DetExecutionKey VARCHAR(100) NULL,
    DetData0 VARCHAR(500) NULL, DetData1 VARCHAR(500) NULL, DetData2 VARCHAR(500) NULL, DetData3 VARCHAR(500) NULL, DetData4 VARCHAR(500) NULL, DetData5 VARCHAR(500) NULL, DetData6 VARCHAR(500) NULL, DetData7 VARCHAR(500) NULL, DetData8 VARCHAR(500) NULL, DetData9 VARCHAR(500) NULL, DetData10 VARCHAR(500) NULL, DetData11 VARCHAR(500) NULL, DetData12 VARCHAR(500) NULL, DetData13 VARCHAR(500) NULL, DetData14 VARCHAR(500) NULL, DetData15 VARCHAR(500) NULL, DetData16 VARCHAR(500) NULL, DetData17 VARCHAR(500) NULL, DetData18 VARCHAR(500) NULL, DetData19 VARCHAR(500) NULL,
    ProcessId INT NULL
);
-- CHK_NET: the corporate Projects table (CLS_Project); connection fields are stored encrypted.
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

-- Internal books: the Minetra tables of the process-run control records and the notification recipients.
IF OBJECT_ID('ControlProcesos', 'U') IS NULL
CREATE TABLE ControlProcesos (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ExecutionKey VARCHAR(100) NULL,
    StartDate DATETIME NULL,
    EndDate DATETIME NULL,
    Finished BIT NULL,
    NotificationSent BIT NULL,
    MultiCompany BIT NULL,
    LastUpdatedBy VARCHAR(20) NULL
);

IF NOT EXISTS (SELECT * FROM sys.schemas WHERE name = 'Encabezado') EXEC('CREATE SCHEMA Encabezado');
IF OBJECT_ID('Encabezado.DestinatariosNotificacion', 'U') IS NULL
CREATE TABLE Encabezado.DestinatariosNotificacion (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NotificationCode VARCHAR(50) NULL,
    ReceiverCode VARCHAR(100) NULL,
    ReceiverType VARCHAR(2) NULL,
    ReceiverName VARCHAR(200) NULL,
    usuario_creador VARCHAR(20) NULL,
    fecha_creacion DATETIME NULL,
    usuario_modifico VARCHAR(20) NULL,
    fecha_modificacion DATETIME NULL,
    Borrado BIT NOT NULL DEFAULT 0
);

-- Internal books: batch senders (CLS_Sender_DAL).
IF OBJECT_ID('Remitentes_Lote', 'U') IS NULL
CREATE TABLE Remitentes_Lote (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL, Email VARCHAR(200) NULL, [Description] VARCHAR(500) NULL,
    Creado_Nombre VARCHAR(50) NULL, Modificado_Nombre VARCHAR(50) NULL
);
