-- eBook (system) database: book registries and the tables their jobs use. Makes a new database, brings an older one to this schema, and is harmless on a current one (CreateEbookDatabase and UpgradeEbookDatabase). One batch, no GO.

IF OBJECT_ID('CONF_CTL_BLOQUE', 'U') IS NULL
CREATE TABLE CONF_CTL_BLOQUE (
    BLOQID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BLOQDS VARCHAR(100) NULL,
    BLOQDSC VARCHAR(100) NULL,
    BLOQTEXT VARCHAR(500) NULL,
    NUMPLANT INT NULL,
    BLOQFCRE DATETIME NULL DEFAULT GETDATE(),
    BLOQFBTC DATETIME NULL,
    BLOQINI INT NULL,
    BLOQACT BIGINT NULL,
    BLOQSTATUS VARCHAR(2) NULL,
    BLOQLOGIN VARCHAR(50) NULL,
    BLOQFLM DATETIME NULL,
    BLOQREP VARCHAR(255) NULL,
    BLOQPOS INT NULL,
    BLOQEST CHAR(1) NULL,
    BLOQREP2 VARCHAR(255) NULL,
    BLOQPREPRO VARCHAR(255) NULL,
    BLOQPARAMPRE VARCHAR(500) NULL,
    BLOQNPREPRO VARCHAR(255) NULL,
    BLOQNPARAMPRE VARCHAR(500) NULL,
    ISVIRTUAL INT NULL,
    ISWORKSPACE BIT NULL,
    ISINTERNAL BIT NULL,
    ISEXCEL BIT NULL,
    Partial_Name_1 VARCHAR(100) NULL,
    Partial_Name_2 VARCHAR(100) NULL,
    Partial_Name_3 VARCHAR(100) NULL,
    Partial_Name_4 VARCHAR(100) NULL,
    Partial_Name_5 VARCHAR(100) NULL,
    TASKLIST_A INT NULL,
    TASKLIST_B INT NULL,
    CARPETA VARCHAR(255) NULL,
    ISFORMODULE BIT NULL,
    MODULE_NAME VARCHAR(100) NULL,
    ID_OBJETO_OBLIG INT NULL,
    project_id INT NULL,
    annexCount INT NULL,
    doubleSigned BIT NULL,
    startToFirstDocument BIT NULL,
    TEMPLATE_ID INT NULL,
    HEADER_TABLE_NAME VARCHAR(128) NULL,
    DETAIL_TABLE_NAME VARCHAR(128) NULL
);

IF OBJECT_ID('eBOOK_DataDictionaryBooks', 'U') IS NULL
CREATE TABLE eBOOK_DataDictionaryBooks (
    DdbId INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DdbName VARCHAR(100) NOT NULL,
    DdbTableName VARCHAR(128) NULL,
    DdbDetailTableName VARCHAR(128) NULL
);

IF OBJECT_ID('CONF_CTL_DOCSTOFILL_BODY', 'U') IS NULL
CREATE TABLE CONF_CTL_DOCSTOFILL_BODY (
    DOCCTRLID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    bookId INT NULL,
    DocStatus INT NULL
);

IF OBJECT_ID('CONF_CTL_DOCSTOFILL_VIEWS', 'U') IS NULL
CREATE TABLE CONF_CTL_DOCSTOFILL_VIEWS (
    bookId INT NULL,
    isDeleted INT NOT NULL DEFAULT 0
);

IF OBJECT_ID('CONF_CTL_DOCSTOFILL_VIEWS_COLS_MAP', 'U') IS NULL
CREATE TABLE CONF_CTL_DOCSTOFILL_VIEWS_COLS_MAP (
    bookId INT NULL,
    isDeleted INT NOT NULL DEFAULT 0
);

IF OBJECT_ID('INFO_RADICADO_MADRE', 'U') IS NULL
CREATE TABLE INFO_RADICADO_MADRE (
    Radicado INT NULL,
    STATUS VARCHAR(2) NULL
);

IF OBJECT_ID('INFO_NEXOS', 'U') IS NULL
CREATE TABLE INFO_NEXOS (
    IDDOCELEC INT NULL,
    IDNEXO INT NULL
);

-- Internal book iSemaphoreConfig (CLS_SemaphoreConfigDAL).
IF OBJECT_ID('iSemaphoreConfig', 'U') IS NULL
CREATE TABLE iSemaphoreConfig (
    id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    scode VARCHAR(50) NULL,
    sname VARCHAR(100) NULL,
    sdescripcion VARCHAR(500) NULL,
    id_programacion INT NULL,
    masterInternalID_5 INT NULL,
    masterInternalID_6 INT NULL,
    masterInternalID_7 INT NULL,
    masterInternalID_8 INT NULL,
    id_informe_verde INT NULL,
    id_informe_amarillo INT NULL,
    id_informe_rojo INT NULL,
    id_informe_semaforo_principal INT NULL,
    sdescripcion_verde VARCHAR(500) NULL,
    sdescripcion_rojo VARCHAR(500) NULL,
    sdescripcion_amarillo VARCHAR(500) NULL,
    busar_agenda BIT NULL,
    HEADER_ERROR INT NOT NULL DEFAULT 0
);

IF NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'iSemaphoreConfig')
INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, NUMPLANT, BLOQSTATUS, ISINTERNAL, HEADER_TABLE_NAME)
VALUES ('iSemaphoreConfig', 'iSemaphoreConfig', 0, '1', 1, 'iSemaphoreConfig');

-- Internal books, part 1 (issue 14): each book's table, registered by its book name in eBOOK_DataDictionaryBooks.
IF OBJECT_ID('eAccountingSystem', 'U') IS NULL
CREATE TABLE eAccountingSystem (
    id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    Nombre VARCHAR(100) NULL,
    Descripcion VARCHAR(500) NULL,
    IdBookPolizas INT NULL,
    IdBookSaldos INT NULL,
    IdBookPresupuestos INT NULL,
    IdCapturaContable INT NULL,
    IdCatalogoCuentas INT NULL,
    IdCatalogoDeptos INT NULL,
    IdBalanzaComprobacion INT NULL,
    IdPolizasPorFecha INT NULL,
    IdPolizasXFechaResumen INT NULL,
    IdAuxMensual INT NULL,
    IdAuxAnual INT NULL,
    BookRelacionCuentaDepto INT NULL,
    IdBalanzaComprobacionAnual INT NULL,
    IdAuxiliarMensualDepto INT NULL,
    IdAuxiliarMensualDeptoNivel INT NULL,
    IdAuxiliarAnualDepto INT NULL,
    IdAuxiliarAnualDeptoNivel INT NULL,
    IdPolizasXFechaResumenDepto INT NULL,
    IdEstadoResultados INT NULL,
    IdEstadoResultadosxDepto INT NULL,
    IdBalanceGeneral INT NULL,
    EsEmpresaConsolidadora BIT NULL,
    lBloquearEditarPolizas BIT NULL
);

IF OBJECT_ID('ActiveUsers', 'U') IS NULL
CREATE TABLE ActiveUsers (
    FIELD_ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UsuarioActivo VARCHAR(100) NULL,
    FechaDeInicio DATETIME NULL,
    Seccion VARCHAR(100) NULL,
    Id_Captura FLOAT NULL
);

IF OBJECT_ID('eAviso', 'U') IS NULL
CREATE TABLE eAviso (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Activo BIT NULL,
    IdProceso INT NULL,
    Instrucciones VARCHAR(MAX) NULL,
    Titulo VARCHAR(200) NULL,
    Valor VARCHAR(500) NULL
);

IF OBJECT_ID('Anios', 'U') IS NULL
CREATE TABLE Anios (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Anio INT NULL
);

IF OBJECT_ID('AyudaTablerosCrystal', 'U') IS NULL
CREATE TABLE AyudaTablerosCrystal (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Filtro INT NULL,
    cod_eva VARCHAR(50) NULL,
    Clave VARCHAR(50) NULL,
    Descripcion VARCHAR(200) NULL
);

IF OBJECT_ID('iSpecialEvent_Sist', 'U') IS NULL
CREATE TABLE iSpecialEvent_Sist (
    num_doc INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BookId INT NULL,
    ViewId INT NULL,
    EventTypeId INT NULL,
    xBookDelegateName VARCHAR(200) NULL,
    InParameters VARCHAR(MAX) NULL,
    OutParameters VARCHAR(MAX) NULL
);

IF OBJECT_ID('TreeStructCfg_Sist', 'U') IS NULL
CREATE TABLE TreeStructCfg_Sist (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BookId INT NULL,
    Code VARCHAR(50) NULL,
    Title VARCHAR(200) NULL,
    ParentFieldName VARCHAR(128) NULL,
    BookCategoryId INT NULL,
    IsAccountingCatalog INT NULL,
    AccountCaracterNumber INT NULL,
    AllowAddNew INT NULL,
    AllowEdit INT NULL,
    AllowExportExcel INT NULL,
    AllowMoveTree INT NULL,
    AllowPrintPreview INT NULL,
    AllowDelete INT NULL
);

IF OBJECT_ID('TreeStructFields_Sist', 'U') IS NULL
CREATE TABLE TreeStructFields_Sist (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TreeCfgId INT NULL,
    FieldName VARCHAR(128) NULL,
    FieldDescription VARCHAR(200) NULL,
    [Order] INT NULL
);

IF OBJECT_ID('iProcess', 'U') IS NULL
CREATE TABLE iProcess (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codigo VARCHAR(50) NULL,
    Descripcion VARCHAR(200) NULL,
    Orden SMALLINT NULL,
    TipoProceso INT NULL,
    Programa VARCHAR(100) NULL,
    Seccion VARCHAR(100) NULL,
    Prompt VARCHAR(200) NULL,
    ExeFullPath VARCHAR(500) NULL,
    ExeParameters VARCHAR(500) NULL,
    StoreProcedure VARCHAR(200) NULL,
    IconPath VARCHAR(500) NULL,
    TipoOpcionMinetra INT NULL,
    OptionId INT NULL,
    ConfiguracionId INT NULL,
    MinetraParameters VARCHAR(500) NULL,
    UpdateAfterExe INT NULL,
    Enabled INT NULL,
    GroupKey VARCHAR(100) NULL
);

IF OBJECT_ID('iCatalogoConfig', 'U') IS NULL
CREATE TABLE iCatalogoConfig (
    FIELD_ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL,
    Name VARCHAR(100) NULL,
    Description VARCHAR(500) NULL,
    idCatalog INT NULL,
    idTreeConfig INT NULL
);

IF OBJECT_ID('iCicloDeFirmas', 'U') IS NULL
CREATE TABLE iCicloDeFirmas (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    BookId INT NULL,
    Descripcion VARCHAR(500) NULL,
    Nombre VARCHAR(100) NULL,
    TipodeCiclo INT NULL,
    PermitirCancelar BIT NULL,
    PermitirDescartar BIT NULL,
    ProcesoTerminalCiclo INT NULL,
    UseSchedule BIT NULL,
    ScheduleId INT NULL,
    ActivarFirmaLote BIT NULL,
    AutoFinalizaProceso BIT NULL,
    ReporteLotes INT NULL,
    ActivaDevolucion BIT NULL,
    ReporteDevolucion INT NULL,
    CamposValidacionSustitucion VARCHAR(500) NULL
);

IF OBJECT_ID('iProcesoDeFirma', 'U') IS NULL
CREATE TABLE iProcesoDeFirma (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    Descripcion VARCHAR(500) NULL
);

IF OBJECT_ID('iDirectoryConfig', 'U') IS NULL
CREATE TABLE iDirectoryConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BookId INT NULL,
    Code VARCHAR(50) NULL,
    Name VARCHAR(100) NULL,
    Description VARCHAR(500) NULL,
    IsPublic INT NULL
);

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

IF OBJECT_ID('INT_DashboardsCfgHdr', 'U') IS NULL
CREATE TABLE INT_DashboardsCfgHdr (
    idDashboard INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NAME VARCHAR(100) NULL,
    Description VARCHAR(500) NULL,
    XMLContent VARCHAR(MAX) NULL,
    XMLName VARCHAR(200) NULL,
    UpdateByChk INT NULL,
    DashboardType INT NULL,
    ReloadInterval INT NULL
);

IF OBJECT_ID('iDBConnection', 'U') IS NULL
CREATE TABLE iDBConnection (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProgramName VARCHAR(100) NULL,
    SectionName VARCHAR(100) NULL,
    DatabaseType INT NULL,
    ServerName VARCHAR(200) NULL,
    DatabaseName VARCHAR(128) NULL,
    UserName VARCHAR(128) NULL,
    DatabasePassword VARCHAR(128) NULL
);

IF OBJECT_ID('iDocumento', 'U') IS NULL
CREATE TABLE iDocumento (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(500) NULL
);

IF OBJECT_ID('iFirmaDelDocumento', 'U') IS NULL
CREATE TABLE iFirmaDelDocumento (
    Numero1evento INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NumeroLink1 INT NULL,
    DocIdBook INT NULL,
    Numero3 INT NULL,
    Numero2 INT NULL,
    Orden INT NULL,
    Text1 VARCHAR(20) NULL,
    DataData1 DATETIME NULL,
    Texto1evento VARCHAR(MAX) NULL,
    Flag1 BIT NULL,
    DataData2 DATETIME NULL,
    Flagevento BIT NULL,
    DataData4 DATETIME NULL
);

IF OBJECT_ID('DestinatariosNotificacion', 'U') IS NULL
CREATE TABLE DestinatariosNotificacion (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NotificationCode VARCHAR(50) NULL,
    ReceiverCode VARCHAR(100) NULL,
    ReceiverType VARCHAR(2) NULL,
    ReceiverName VARCHAR(200) NULL,
    usuario_creador VARCHAR(20) NULL,
    fecha_creacion DATETIME NULL,
    usuario_modifico VARCHAR(20) NULL,
    fecha_modificacion DATETIME NULL
);

IF OBJECT_ID('usuario_aplicacion', 'U') IS NULL
CREATE TABLE usuario_aplicacion (
    Iniciales VARCHAR(20) NOT NULL PRIMARY KEY,
    NombreCompuesto VARCHAR(200) NULL
);

INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName)
SELECT b.Name, b.TableName FROM (VALUES
    ('eAccountingSystem', 'eAccountingSystem'), ('ActiveUsers', 'ActiveUsers'), ('eAviso', 'eAviso'),
    ('Anios', 'Anios'), ('AyudaTablerosCrystal', 'AyudaTablerosCrystal'), ('iSpecialEvent_Sist', 'iSpecialEvent_Sist'),
    ('TreeStructCfg_Sist', 'TreeStructCfg_Sist'), ('TreeStructFields_Sist', 'TreeStructFields_Sist'), ('iProcess', 'iProcess'),
    ('iCatalogoConfig', 'iCatalogoConfig'), ('iCicloDeFirmas', 'iCicloDeFirmas'), ('iProcesoDeFirma', 'iProcesoDeFirma'),
    ('iDirectoryConfig', 'iDirectoryConfig'), ('ControlProcesos', 'ControlProcesos'), ('eDashboard_Sist', 'INT_DashboardsCfgHdr'),
    ('iDBConnection', 'iDBConnection'), ('iDocumento', 'iDocumento'), ('iFirmaDelDocumento', 'iFirmaDelDocumento'),
    ('DestinatariosNotificacion', 'DestinatariosNotificacion')) AS b (Name, TableName)
WHERE NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks d WHERE d.DdbName = b.Name);
