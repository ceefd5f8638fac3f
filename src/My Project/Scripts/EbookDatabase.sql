-- eBook (system) database: book registries and the tables their jobs use. Makes a new database, brings an older one to this schema, and is harmless on a current one (CreateEbookDatabase, UpgradeEbookDatabase and UpdateEbookTable). One batch, no GO.

-- Schema of the help tables that CLS_HELP reads (NALCPS.<table>).
IF NOT EXISTS (SELECT * FROM sys.schemas WHERE name = 'NALCPS') EXEC('CREATE SCHEMA NALCPS');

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

-- Front and CRM: the books iFrontGeneralConfig (Front CLS_GeneralConfigDAL), CRM_Hotels (CLS_HotelDAL) and CRM_RelHotel (CLS_HotelCompanyRelationDAL).
IF OBJECT_ID('iFrontGeneralConfig', 'U') IS NULL
CREATE TABLE iFrontGeneralConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Db_CapctBookId INT NULL,
    Db_DatosBookId INT NULL,
    Tab_EstBookId INT NULL,
    Tabcia73BookId INT NULL,
    Tab_htBookId INT NULL,
    Tab_tcBookId INT NULL,
    TabConfBookId INT NULL,
    FR240010BookId INT NULL,
    HEADER_ERROR INT NOT NULL DEFAULT 0
);
IF OBJECT_ID('CRM_Hotels', 'U') IS NULL
CREATE TABLE CRM_Hotels (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL,
    Name VARCHAR(100) NULL,
    Description VARCHAR(255) NULL,
    Server VARCHAR(100) NULL,
    Port INT NULL,
    TypTab VARCHAR(20) NULL,
    EmailHotelAdmin VARCHAR(100) NULL,
    HEADER_ERROR INT NOT NULL DEFAULT 0
);
IF OBJECT_ID('CRM_RelHotel', 'U') IS NULL
CREATE TABLE CRM_RelHotel (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdEmpresa INT NULL,
    IdHotel INT NULL,
    ClaveHotel VARCHAR(50) NULL,
    HEADER_ERROR INT NOT NULL DEFAULT 0
);
IF NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'iFrontGeneralConfig')
INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, NUMPLANT, BLOQSTATUS, ISINTERNAL, HEADER_TABLE_NAME)
VALUES ('iFrontGeneralConfig', 'iFrontGeneralConfig', 0, '1', 1, 'iFrontGeneralConfig');
IF NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'CRM_Hotels')
INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, NUMPLANT, BLOQSTATUS, ISINTERNAL, HEADER_TABLE_NAME)
VALUES ('CRM_Hotels', 'CRM_Hotels', 0, '1', 1, 'CRM_Hotels');
IF NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'CRM_RelHotel')
INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, NUMPLANT, BLOQSTATUS, ISINTERNAL, HEADER_TABLE_NAME)
VALUES ('CRM_RelHotel', 'CRM_RelHotel', 0, '1', 1, 'CRM_RelHotel');

-- Internal books: the internal books of CLS_ForumQuestionDAL … CLS_ResultadoProceso_DAL, found by name through eBOOK_DataDictionaryBooks,
-- and the framework's data dictionary tables DDDICNASA (columns per table, filled from the tables made so far) and DDSPNASA (stored procedures).
IF OBJECT_ID('iQuestions', 'U') IS NULL
CREATE TABLE iQuestions (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Name VARCHAR(500) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iQuestions')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iQuestions', 'iQuestions');

IF OBJECT_ID('iForumTopic', 'U') IS NULL
CREATE TABLE iForumTopic (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Name VARCHAR(500) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iForumTopic')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iForumTopic', 'iForumTopic');

IF OBJECT_ID('Meses', 'U') IS NULL
CREATE TABLE Meses (Id INT NOT NULL PRIMARY KEY, Name VARCHAR(50) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'Meses')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('Meses', 'Meses');

IF OBJECT_ID('ProgramParameters', 'U') IS NULL
CREATE TABLE ProgramParameters (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ID_Procedure INT NULL,
    NAME VARCHAR(100) NULL,
    DESCRIPTION VARCHAR(500) NULL,
    Comparator VARCHAR(20) NULL,
    Default_Value VARCHAR(500) NULL,
    Environment_Variable INT NULL,
    Field_Type VARCHAR(50) NULL,
    Id_Help INT NULL,
    Mandatory BIT NULL,
    Read_Only BIT NULL,
    Type VARCHAR(50) NULL,
    FatherField VARCHAR(100) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'ProgramParameters')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('ProgramParameters', 'ProgramParameters');

IF OBJECT_ID('ProceduresDb', 'U') IS NULL
CREATE TABLE ProceduresDb (
    PK_PROCEDURES_DB INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CODE VARCHAR(50) NULL,
    NAME VARCHAR(128) NULL,
    DESCRIPTION VARCHAR(500) NULL,
    PROCEDURESQL VARCHAR(MAX) NULL,
    FG_INTERACTIVE_MODE INT NULL,
    CONFIRMATIONMENSSAGE VARCHAR(500) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'ProceduresDb')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('ProceduresDb', 'ProceduresDb');

IF OBJECT_ID('DICCIONARIODETALLE', 'U') IS NULL
CREATE TABLE DICCIONARIODETALLE (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PK_DICCIONARIO_MAESTRA INT NULL,
    CODIGO_00_2 INT NULL,
    DICCIONARIO_TIPO VARCHAR(50) NULL,
    CODIGO_02_5 VARCHAR(10) NULL,
    NAME VARCHAR(128) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'DICCIONARIODETALLE')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('DICCIONARIODETALLE', 'DICCIONARIODETALLE');

IF OBJECT_ID('DDDICNASA', 'U') IS NULL
CREATE TABLE DDDICNASA (CODE VARCHAR(128) NOT NULL, FIELDNAME VARCHAR(128) NOT NULL, NAME VARCHAR(128) NULL);
IF NOT EXISTS (SELECT * FROM DDDICNASA)
INSERT INTO DDDICNASA (CODE, FIELDNAME, NAME) SELECT TABLE_NAME, COLUMN_NAME, COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS;
IF OBJECT_ID('DDSPNASA', 'U') IS NULL
CREATE TABLE DDSPNASA (SPNAME VARCHAR(128) NOT NULL);

IF OBJECT_ID('iIntegradorConfig', 'U') IS NULL
CREATE TABLE iIntegradorConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    Nombre VARCHAR(100) NULL,
    Descripcion VARCHAR(500) NULL,
    UsarAgenda INT NULL,
    BOOK_ID INT NULL,
    VIEW_ID INT NULL,
    ScheduleId INT NULL,
    ShowEmailButton BIT NULL,
    SysAdd INT NULL, NoAdd INT NULL, SysEdit INT NULL, NoEdit INT NULL, SysDelete INT NULL, NoDelete INT NULL,
    SysTracing INT NULL, NoTracing INT NULL, SysTools INT NULL, NoTools INT NULL,
    AutoSummaryTypeNum BIT NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iIntegradorConfig')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iIntegradorConfig', 'iIntegradorConfig');

IF OBJECT_ID('iIntegradorPestanas', 'U') IS NULL
CREATE TABLE iIntegradorPestanas (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdLibro INT NULL,
    PageName VARCHAR(100) NULL,
    PageDescription VARCHAR(500) NULL,
    RelationFieldName VARCHAR(100) NULL,
    RelationType INT NULL,
    IdConfiguracion INT NULL,
    ViewId INT NULL,
    OrderIndex INT NULL,
    CampoPadreRelacional VARCHAR(100) NULL,
    Active CHAR(1) NULL DEFAULT 'A'
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iIntegradorPestanas')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iIntegradorPestanas', 'iIntegradorPestanas');

IF OBJECT_ID('dbCONF_CAPTURAS', 'U') IS NULL
CREATE TABLE dbCONF_CAPTURAS (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL,
    Name VARCHAR(100) NULL,
    ActualFolio BIGINT NULL,
    BookId INT NULL,
    TemplateId INT NULL,
    AccountingSystemId INT NULL,
    Status CHAR(1) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'dbCONF_CAPTURAS')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('dbCONF_CAPTURAS', 'dbCONF_CAPTURAS');

IF OBJECT_ID('dbCONF_CAPTURAScampos', 'U') IS NULL
CREATE TABLE dbCONF_CAPTURAScampos (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ConfigurationId INT NULL,
    FieldName VARCHAR(128) NULL,
    FieldType VARCHAR(50) NULL,
    SectionType VARCHAR(10) NULL,
    IsCharge VARCHAR(2) NULL,
    IsCredit VARCHAR(2) NULL,
    IsGroup VARCHAR(2) NULL,
    IsIdCaptura VARCHAR(2) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'dbCONF_CAPTURAScampos')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('dbCONF_CAPTURAScampos', 'dbCONF_CAPTURAScampos');

-- Help documents of the capture configurations; their group and field columns are the ones each configuration names.
IF OBJECT_ID('cfgDocumentos', 'U') IS NULL
CREATE TABLE cfgDocumentos (CODIGO VARCHAR(50) NULL, CONFIG_CAPTURAS_ID INT NULL);

-- Counters by key, read by dbo.FUNC_OBTENER_CONTADOR.
IF OBJECT_ID('CONTADORES', 'U') IS NULL
CREATE TABLE CONTADORES (Clave VARCHAR(20) NOT NULL PRIMARY KEY, Contador INT NOT NULL DEFAULT 0);
IF OBJECT_ID('dbo.FUNC_OBTENER_CONTADOR', 'FN') IS NULL
EXEC('CREATE FUNCTION dbo.FUNC_OBTENER_CONTADOR(@Clave VARCHAR(20)) RETURNS INT AS BEGIN RETURN (SELECT Contador FROM CONTADORES WHERE Clave = @Clave) END');

-- eIntegratorConfig: CVE_INTEGRADOR_CFG is the configuration's id, copied from the identity when a row is made, so that a soft delete can negate it.
IF OBJECT_ID('eIntegratorConfig', 'U') IS NULL
CREATE TABLE eIntegratorConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CVE_INTEGRADOR_CFG INT NULL,
    CLAVE_INTEGRADOR VARCHAR(50) NULL,
    NOMBRE VARCHAR(100) NULL,
    DESCRIPCION VARCHAR(500) NULL,
    BOTON_CORREO BIT NULL,
    RESUMEN_NUMERICO BIT NULL,
    USAR_AGENDA BIT NULL,
    LIBRO VARCHAR(100) NULL,
    CLAVE_VISTA VARCHAR(50) NULL,
    CLAVE_AGENDA VARCHAR(50) NULL,
    PROCESO_AGREGAR INT NULL,
    PROCESO_EDITAR INT NULL,
    PROCESO_BORRAR INT NULL,
    TIEMPO_REFRESCO INT NULL,
    PERSONALIZA_USUARIO BIT NULL
);
IF OBJECT_ID('eIntegratorConfig_Key', 'TR') IS NULL
EXEC('CREATE TRIGGER eIntegratorConfig_Key ON eIntegratorConfig AFTER INSERT AS UPDATE eIntegratorConfig SET CVE_INTEGRADOR_CFG = Id WHERE Id IN (SELECT Id FROM inserted)');
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'eIntegratorConfig')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('eIntegratorConfig', 'eIntegratorConfig');

IF OBJECT_ID('eIntegratorPage', 'U') IS NULL
CREATE TABLE eIntegratorPage (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, CLAVE_INTEGRADOR VARCHAR(50) NULL, NOMBRE VARCHAR(100) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'eIntegratorPage')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('eIntegratorPage', 'eIntegratorPage');

IF OBJECT_ID('eIntegratorSubset', 'U') IS NULL
CREATE TABLE eIntegratorSubset (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, CLAVE_INTEGRADOR VARCHAR(50) NULL, NOMBRE VARCHAR(100) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'eIntegratorSubset')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('eIntegratorSubset', 'eIntegratorSubset');

IF OBJECT_ID('ProcesosModulos', 'U') IS NULL
CREATE TABLE ProcesosModulos (
    Idprmo INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL,
    Name VARCHAR(100) NULL,
    Description VARCHAR(500) NULL,
    ModuleName VARCHAR(100) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'ProcesosModulos')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('ProcesosModulos', 'ProcesosModulos');

IF OBJECT_ID('Notificaciones', 'U') IS NULL
CREATE TABLE Notificaciones (
    Id_Notificacion INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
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
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'Notificaciones')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('Notificaciones', 'Notificaciones');

IF OBJECT_ID('ProductoSatelite', 'U') IS NULL
CREATE TABLE ProductoSatelite (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre VARCHAR(100) NULL,
    Version VARCHAR(50) NULL,
    Descripcion VARCHAR(500) NULL,
    URL VARCHAR(500) NULL,
    ExeFile VARCHAR(255) NULL,
    Icono VARCHAR(255) NULL,
    FechaExpiracion DATETIME NULL,
    FechaInstalacion DATETIME NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'ProductoSatelite')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('ProductoSatelite', 'ProductoSatelite');

-- The book ResultadoProcesos keeps its records in tables named as in the Minetra database; its detail rows carry the header's Id.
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
    Id INT NOT NULL,
    Ownership VARCHAR(10) NULL,
    DetExecutionKey VARCHAR(100) NULL,
    DetData0 VARCHAR(500) NULL, DetData1 VARCHAR(500) NULL, DetData2 VARCHAR(500) NULL, DetData3 VARCHAR(500) NULL, DetData4 VARCHAR(500) NULL, DetData5 VARCHAR(500) NULL, DetData6 VARCHAR(500) NULL, DetData7 VARCHAR(500) NULL, DetData8 VARCHAR(500) NULL, DetData9 VARCHAR(500) NULL, DetData10 VARCHAR(500) NULL, DetData11 VARCHAR(500) NULL, DetData12 VARCHAR(500) NULL, DetData13 VARCHAR(500) NULL, DetData14 VARCHAR(500) NULL, DetData15 VARCHAR(500) NULL, DetData16 VARCHAR(500) NULL, DetData17 VARCHAR(500) NULL, DetData18 VARCHAR(500) NULL, DetData19 VARCHAR(500) NULL,
    ProcessId INT NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'ResultadoProcesos')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName, DdbDetailTableName) VALUES ('ResultadoProcesos', 'MINETRA_ResultadoProcesos', 'MINETRA_ResultadoProcesosDet');

-- Workflow steps of the signing cycles, their signer groups and members, courses and themes, and the steps per theme.
IF OBJECT_ID('iPasosFlujoDeTrabajo', 'U') IS NULL
CREATE TABLE iPasosFlujoDeTrabajo (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdCiclo INT NULL,
    ClavePaso VARCHAR(50) NULL,
    Nombre VARCHAR(100) NULL,
    Descripcion VARCHAR(500) NULL,
    OrdenDelPaso INT NULL,
    PermiteImportarDocto BIT NULL,
    DigitalizaParaFirmar BIT NULL,
    ReglasPaso VARCHAR(MAX) NULL
);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iPasosFlujoDeTrabajo')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iPasosFlujoDeTrabajo', 'iPasosFlujoDeTrabajo');

IF OBJECT_ID('iGruposxDocumentar', 'U') IS NULL
CREATE TABLE iGruposxDocumentar (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, ClavePaso INT NULL, PasoFlujoTrabajo INT NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iGruposxDocumentar')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iGruposxDocumentar', 'iGruposxDocumentar');

IF OBJECT_ID('iCatalogoDeIntegrantesxGrupoxDocumentar', 'U') IS NULL
CREATE TABLE iCatalogoDeIntegrantesxGrupoxDocumentar (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, IdGrupo INT NULL, ClaveIntegrante VARCHAR(50) NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iCatalogoDeIntegrantesxGrupoxDocumentar')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iCatalogoDeIntegrantesxGrupoxDocumentar', 'iCatalogoDeIntegrantesxGrupoxDocumentar');

IF OBJECT_ID('iCatalogoDeIntegrantes', 'U') IS NULL
CREATE TABLE iCatalogoDeIntegrantes (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Clave VARCHAR(50) NULL, Nombre VARCHAR(100) NULL, Iniciales VARCHAR(10) NULL, IdCiclo INT NULL);

IF OBJECT_ID('iCursosxCiclosEscolares', 'U') IS NULL
CREATE TABLE iCursosxCiclosEscolares (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, CicloId INT NULL, CursoId INT NULL);
IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'iCursosxCiclosEscolares')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('iCursosxCiclosEscolares', 'iCursosxCiclosEscolares');

IF OBJECT_ID('iCursos', 'U') IS NULL
CREATE TABLE iCursos (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Nombre VARCHAR(100) NULL, TemaId INT NULL);
IF OBJECT_ID('iTemas', 'U') IS NULL
CREATE TABLE iTemas (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Clave VARCHAR(50) NULL, ClaveTipoDeCapacitacion VARCHAR(50) NULL);
IF OBJECT_ID('CU012_ConsultaDePasosPorTema', 'V') IS NULL
EXEC('CREATE VIEW CU012_ConsultaDePasosPorTema AS SELECT p.*, t.Clave AS iTemas FROM iPasosFlujoDeTrabajo p JOIN iCursosxCiclosEscolares cc ON cc.CicloId = p.IdCiclo JOIN iCursos c ON c.Id = cc.CursoId JOIN iTemas t ON t.Id = c.TemaId');

IF OBJECT_ID('tblDataGrupoDeFirmantexDocumentoDeTrabajo', 'U') IS NULL
CREATE TABLE tblDataGrupoDeFirmantexDocumentoDeTrabajo (Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY, iDocumentosdeTrabajo INT NULL, iGruposxDocumentar INT NULL, iCiclosEscolares INT NULL);

-- The catalogue key of the member with these initials.
IF OBJECT_ID('dbo.Funcion_Integrante_Grupo_Usuario', 'FN') IS NULL
EXEC('CREATE FUNCTION dbo.Funcion_Integrante_Grupo_Usuario(@Iniciales VARCHAR(10)) RETURNS VARCHAR(50) AS BEGIN RETURN (SELECT TOP 1 Clave FROM iCatalogoDeIntegrantes WHERE Iniciales = @Iniciales) END');

-- Internal books: each book's table, registered by its book name in eBOOK_DataDictionaryBooks.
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
    Flag1 INT NULL,
    DataData2 DATETIME NULL,
    Flagevento BIT NULL,
    DataData4 DATETIME NULL
);
IF EXISTS (SELECT * FROM sys.columns WHERE object_id = OBJECT_ID('iFirmaDelDocumento') AND name = 'Flag1' AND system_type_id = 104)
ALTER TABLE iFirmaDelDocumento ALTER COLUMN Flag1 INT NULL;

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

-- Internal books: agenda, schedule configurations, senders, template pages, movement and
-- account types, SQL triggers, layouts, calendars and complementary template controls. Each book is found
-- by its name through eBOOK_DataDictionaryBooks.
-- Agenda_Sistema and eSchedulesConfig: id_eBook is the book's key; Id, the record's id, is copied from it when a row is made, so that a soft delete can negate it.
IF OBJECT_ID('Agenda_Sistema', 'U') IS NULL
CREATE TABLE Agenda_Sistema (
    id_eBook INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Id INT NULL,
    CreationDate DATETIME NULL DEFAULT GETDATE(),
    ActivityTypeName VARCHAR(100) NULL, SubActivityTypeName VARCHAR(100) NULL,
    AssignedUser VARCHAR(50) NULL, Supervisor VARCHAR(50) NULL, Supervisor2 VARCHAR(50) NULL, AsignadoPor VARCHAR(50) NULL,
    Comment VARCHAR(MAX) NULL,
    CancelationDate DATETIME NULL, EndDate DATETIME NULL, EstimatedDate DATETIME NULL, ModificationDate DATETIME NULL,
    OriginalDate DATETIME NULL, ReprogDate DATETIME NULL, StartDate DATETIME NULL,
    StartHour INT NULL, StartMinute INT NULL,
    Help1 VARCHAR(100) NULL, HelpId1 INT NULL, Help2 VARCHAR(100) NULL, HelpId2 INT NULL, Help3 VARCHAR(100) NULL, HelpId3 INT NULL,
    HighPriority VARCHAR(10) NULL, StatusId INT NULL, ScheduleConfigCode VARCHAR(50) NULL, Notify INT NULL,
    Resultado VARCHAR(500) NULL, Meta VARCHAR(500) NULL, Enterado VARCHAR(10) NULL,
    AllDay INT NULL, Location VARCHAR(200) NULL, PercentComplete INT NULL, ReminderInfo VARCHAR(500) NULL, Type INT NULL,
    AgendaCodeSecundaria VARCHAR(50) NULL, AppointmentIdSecundaria INT NULL, HelpDocCodeSecundaria INT NULL, HelpDocIdSecundaria INT NULL,
    HelpDocCodeOriginalSecundaria INT NULL, HelpDocIdOriginalSecundaria INT NULL, AppointmentIdOriginalSecundaria INT NULL
);
IF OBJECT_ID('Agenda_Sistema_Id', 'TR') IS NULL
EXEC('CREATE TRIGGER Agenda_Sistema_Id ON Agenda_Sistema AFTER INSERT AS UPDATE Agenda_Sistema SET Id = id_eBook WHERE id_eBook IN (SELECT id_eBook FROM inserted)');

IF OBJECT_ID('iScheduleConfig', 'U') IS NULL
CREATE TABLE iScheduleConfig (
    iln_field INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ibk_00001 INT NULL, sfield VARCHAR(50) NULL, ds VARCHAR(500) NULL, nc VARCHAR(100) NULL,
    il_field1 INT NULL, il_field2 INT NULL, il_field3 INT NULL, il_field4 INT NULL, il_field5 INT NULL,
    il_field6 INT NULL, il_field7 INT NULL, il_field8 INT NULL, il_field9 INT NULL,
    if_pub INT NULL, isview VARCHAR(128) NULL, if_field1 BIT NULL, if_field2 BIT NULL,
    ifield1 VARCHAR(100) NULL, ifield2 VARCHAR(100) NULL, ifield3 VARCHAR(500) NULL, field1 VARCHAR(10) NULL, cb INT NULL
);

IF OBJECT_ID('llantia_asigna_tareas1', 'U') IS NULL
CREATE TABLE llantia_asigna_tareas1 (
    ll_01527 INT NULL,
    ll_tarea VARCHAR(50) NULL
);

IF OBJECT_ID('iScheduleUserConfig', 'U') IS NULL
CREATE TABLE iScheduleUserConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Initial_Hour VARCHAR(10) NULL, Final_Hour VARCHAR(10) NULL, Interval VARCHAR(20) NULL, Anticipation_Days VARCHAR(20) NULL,
    View_Expired_Activities VARCHAR(20) NULL,
    Background_Color INT NULL, Duration_Color INT NULL, Text_Color INT NULL,
    Background_In_Process_Color INT NULL, Duration_In_Process_Color INT NULL, Text_In_Process_Color INT NULL,
    Background_Finished_Color INT NULL, Duration_Finished_Color INT NULL, Text_Finished_Color INT NULL,
    Background_Cancelled_Color INT NULL, Duration_Cancelled_Color INT NULL, Text_Cancelled_Color INT NULL,
    Background_Postponed_Color INT NULL, duration_postponed_color INT NULL, text_postponed_color INT NULL,
    Group_Type INT NULL, ActiveViewType INT NULL
);

IF OBJECT_ID('Sender', 'U') IS NULL
CREATE TABLE Sender (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL, Email VARCHAR(200) NULL, Description VARCHAR(500) NULL
);

IF OBJECT_ID('TemplatePages_Sist', 'U') IS NULL
CREATE TABLE TemplatePages_Sist (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TemplateId INT NULL, Name VARCHAR(100) NULL, Description VARCHAR(500) NULL, OrderNum INT NULL
);

IF OBJECT_ID('eTipoMovimiento', 'U') IS NULL
CREATE TABLE eTipoMovimiento (
    id_eBook INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL, Name VARCHAR(100) NULL
);

IF OBJECT_ID('TiposDeCuenta', 'U') IS NULL
CREATE TABLE TiposDeCuenta (
    id_eBook INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL, Description VARCHAR(500) NULL, Name VARCHAR(100) NULL
);

IF OBJECT_ID('tTriggersSQL', 'U') IS NULL
CREATE TABLE tTriggersSQL (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Name VARCHAR(128) NULL, Description VARCHAR(500) NULL, Code VARCHAR(50) NULL, TriggerScript NVARCHAR(MAX) NULL,
    BookNameTrigger VARCHAR(100) NULL, IsTriggerInserted INT NULL, IsTriggerUpdated INT NULL, IsTriggerDeleted INT NULL
);

-- The body that a registered trigger is regenerated with (CLS_TriggersSQL_DAL.UpdateFieldTriggerScript).
IF OBJECT_ID('dbo.GetStringToTableDef') IS NULL
EXEC('CREATE FUNCTION dbo.GetStringToTableDef(@Name NVARCHAR(128)) RETURNS NVARCHAR(MAX) AS BEGIN RETURN N''SET NOCOUNT ON;'' END');

IF OBJECT_ID('eControlLayout', 'U') IS NULL
CREATE TABLE eControlLayout (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FormName VARCHAR(100) NULL, LayoutName VARCHAR(100) NULL, ExtraKey VARCHAR(100) NULL, LayoutXml NVARCHAR(MAX) NULL,
    IsDefault BIT NULL, Login VARCHAR(50) NULL, changed_date DATETIME NULL DEFAULT GETDATE(), id_tipo_movimiento INT NULL
);

IF OBJECT_ID('eLayoutFieldConfig', 'U') IS NULL
CREATE TABLE eLayoutFieldConfig (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    eLayoutBookConfigId INT NULL, FieldName VARCHAR(100) NULL, ValueIndex INT NULL, ValueLenght INT NULL, IsMandatory BIT NULL
);

IF OBJECT_ID('eLayoutFieldValidation', 'U') IS NULL
CREATE TABLE eLayoutFieldValidation (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    eLayoutFieldConfigId INT NULL, LevelRisk FLOAT NULL, MessageAlert VARCHAR(500) NULL, ComparatorType INT NULL,
    ComparatorValue VARCHAR(500) NULL, Regex VARCHAR(500) NULL
);

IF OBJECT_ID('eSchedulesConfig', 'U') IS NULL
CREATE TABLE eSchedulesConfig (
    id_eBook INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Id INT NULL,
    Cod VARCHAR(50) NULL, Nom VARCHAR(100) NULL, Nom03 VARCHAR(100) NULL, Description VARCHAR(500) NULL,
    Val00 BIT NULL, Val01 BIT NULL, Val02 BIT NULL,
    Txt01 VARCHAR(20) NULL, Txt02 VARCHAR(20) NULL, Txt03 NVARCHAR(MAX) NULL, Txt04 VARCHAR(100) NULL, Txt05 VARCHAR(100) NULL,
    Txt06 VARCHAR(100) NULL, Txt07 VARCHAR(100) NULL, Txt08 VARCHAR(100) NULL, Txt09 VARCHAR(100) NULL, Txt10 VARCHAR(100) NULL,
    Txt11 VARCHAR(100) NULL, Txt12 VARCHAR(100) NULL, Txt13 VARCHAR(100) NULL, Txt14 VARCHAR(100) NULL, Txt15 VARCHAR(100) NULL,
    Txt16 VARCHAR(100) NULL, Txt17 VARCHAR(100) NULL, Txt18 VARCHAR(100) NULL, Txt19 VARCHAR(100) NULL, Txt20 VARCHAR(100) NULL,
    Txt21 VARCHAR(100) NULL, Txt22 VARCHAR(100) NULL, Txt23 VARCHAR(100) NULL, Txt24 VARCHAR(100) NULL, Txt25 VARCHAR(100) NULL,
    Txt26 VARCHAR(100) NULL, Txt27 VARCHAR(100) NULL, Txt28 VARCHAR(100) NULL, Txt29 VARCHAR(100) NULL, Txt30 VARCHAR(100) NULL,
    Txt31 VARCHAR(100) NULL, Txt32 VARCHAR(100) NULL, Txt33 VARCHAR(100) NULL, Txt34 VARCHAR(100) NULL, Txt35 VARCHAR(100) NULL,
    Txt36 VARCHAR(100) NULL, Txt37 VARCHAR(100) NULL,
    Num00 INT NULL, Num01 INT NULL, Num02 INT NULL, Num03 INT NULL, Num04 INT NULL, Num05 INT NULL, Num06 INT NULL,
    Num07 INT NULL, Num08 INT NULL, Num09 INT NULL, Num10 INT NULL,
    Fec00 DATETIME NULL, Fec01 DATETIME NULL, AddProcID INT NULL, EditProcID INT NULL, DelProcID INT NULL
);
IF OBJECT_ID('eSchedulesConfig_Id', 'TR') IS NULL
EXEC('CREATE TRIGGER eSchedulesConfig_Id ON eSchedulesConfig AFTER INSERT AS UPDATE eSchedulesConfig SET Id = id_eBook WHERE id_eBook IN (SELECT id_eBook FROM inserted)');

IF OBJECT_ID('CompControls_Sist', 'U') IS NULL
CREATE TABLE CompControls_Sist (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    fCrea DATETIME NULL, uCrea VARCHAR(50) NULL, c_nom VARCHAR(100) NULL, c_cap VARCHAR(200) NULL, type INT NULL,
    coordX INT NULL, coordY INT NULL, Plantilla_id INT NULL, sheets INT NULL, sizeY INT NULL, sizeX INT NULL,
    SourceType INT NULL, SourceId INT NULL, Taborder INT NULL
);

IF OBJECT_ID('CompControlsDet_Sist', 'U') IS NULL
CREATE TABLE CompControlsDet_Sist (
    Id INT NULL, fCrea DATETIME NULL, uCrea VARCHAR(50) NULL, bookField VARCHAR(100) NULL, ctlField VARCHAR(100) NULL
);

-- The tables that complementary template controls are written to.
IF OBJECT_ID('SecBooks', 'U') IS NULL
CREATE TABLE SecBooks (
    ctlTableName VARCHAR(128) NULL,
    ctlDetTableName VARCHAR(128) NULL
);

IF NOT EXISTS (SELECT * FROM SecBooks)
INSERT INTO SecBooks (ctlTableName, ctlDetTableName) VALUES ('CompControls_Sist', 'CompControlsDet_Sist');

INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName, DdbDetailTableName)
SELECT b.Name, b.TableName, b.DetailTableName FROM (VALUES
    ('Agenda_Sistema', 'Agenda_Sistema', NULL), ('iScheduleConfig', 'iScheduleConfig', NULL),
    ('iScheduleUserConfig', 'iScheduleUserConfig', NULL), ('Sender', 'Sender', NULL),
    ('TemplatePages_Sist', 'TemplatePages_Sist', NULL), ('eTipoMovimiento', 'eTipoMovimiento', NULL),
    ('TiposDeCuenta', 'TiposDeCuenta', NULL), ('iTriggersSQL', 'tTriggersSQL', NULL),
    ('eControlLayout', 'eControlLayout', NULL), ('eLayoutFieldConfig', 'eLayoutFieldConfig', NULL),
    ('eLayoutFieldValidation', 'eLayoutFieldValidation', NULL), ('eSchedulesConfig', 'eSchedulesConfig', NULL),
    ('CompControls_Sist', 'CompControls_Sist', 'CompControlsDet_Sist')) AS b (Name, TableName, DetailTableName)
WHERE NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks d WHERE d.DdbName = b.Name);

-- eBOOK books, templates and documents: attachments, templates and their fields, helps,
-- notes, session variables, related keys.
IF OBJECT_ID('FileAttach', 'U') IS NULL
CREATE TABLE FileAttach (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FileName VARCHAR(255) NULL,
    FileSize REAL NULL,
    FileData VARBINARY(MAX) NULL,
    ContentType VARCHAR(100) NULL,
    ProgramSec VARCHAR(100) NULL,
    IdSec INT NULL,
    AttachDate DATETIME NOT NULL DEFAULT GETDATE()
);

IF OBJECT_ID('EF_TempCrystal', 'U') IS NULL
CREATE TABLE EF_TempCrystal (
    idEF_TempCrystal INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    filedoc VARBINARY(MAX) NULL
);

IF OBJECT_ID('CONF_DOC', 'U') IS NULL
CREATE TABLE CONF_DOC (
    CVE_DOC INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TIPO_DOC INT NULL,
    DESC_DOC VARCHAR(255) NULL,
    ULT_PASW VARCHAR(50) NULL,
    ULT_ACC DATETIME NULL,
    ALTO_PNLENC INT NULL,
    REPORTE VARCHAR(255) NULL,
    PLANTILLA_PADRE INT NULL,
    CVE_BLOQ INT NULL,
    ESTATUS CHAR(1) NULL,
    COMMON_TEMPLATE INT NULL,
    VERSION VARCHAR(50) NULL,
    LETRA_ECLESIAL VARCHAR(10) NULL
);

IF OBJECT_ID('doc_conf_doc', 'V') IS NULL
EXEC('CREATE VIEW doc_conf_doc AS SELECT CVE_DOC AS cve_doc, TIPO_DOC AS tipo_doc, DESC_DOC AS desc_doc, ULT_PASW AS ult_pasw, ULT_ACC AS ult_acc,
    ALTO_PNLENC AS alto_pnlenc, REPORTE AS reporte, PLANTILLA_PADRE AS PLANTILLAPADRE, CVE_BLOQ AS cve_bloq, ESTATUS AS estatus,
    COMMON_TEMPLATE AS common_tmplt, VERSION AS version, LETRA_ECLESIAL AS letra_eclesial FROM CONF_DOC');

IF OBJECT_ID('Views', 'V') IS NULL
EXEC('CREATE VIEW Views AS SELECT CVE_DOC AS Cve_Doc, TIPO_DOC AS Tipo_Doc, DESC_DOC AS Desc_Doc, DESC_DOC AS NOMBRE_TEMP, ULT_PASW AS Ult_Pasw,
    ULT_ACC AS Ult_Acc, ALTO_PNLENC AS Alto_Pnlenc, REPORTE AS Reporte, PLANTILLA_PADRE AS PlantillaPadre, CVE_BLOQ AS Cve_Bloq,
    ESTATUS AS Estatus, COMMON_TEMPLATE AS Common_Template, VERSION AS Version FROM CONF_DOC');

IF OBJECT_ID('Filters', 'V') IS NULL
EXEC('CREATE VIEW Filters AS SELECT * FROM Views');

IF OBJECT_ID('doc_numsec', 'U') IS NULL
CREATE TABLE doc_numsec (
    cve_doc INT NOT NULL,
    cve_sec VARCHAR(10) NOT NULL,
    tot INT NULL,
    num_largo INT NULL
);

IF OBJECT_ID('doc_cond_agrup', 'U') IS NULL
CREATE TABLE doc_cond_agrup (
    cve_doc INT NOT NULL,
    cve_agrup INT NOT NULL,
    cond_valor VARCHAR(10) NULL
);

IF OBJECT_ID('CVE02', 'U') IS NULL
CREATE TABLE CVE02 (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CVE_PLANT INT NULL,
    DESCRIP VARCHAR(255) NULL,
    HELP_ID INT NULL,
    MANDATORY CHAR(1) NULL,
    COORD_X INT NULL,
    COORD_Y INT NULL,
    SECCION CHAR(1) NULL,
    ORDEN INT NULL,
    LARGO INT NULL,
    CAMPO VARCHAR(100) NULL,
    CAMPO_DEP VARCHAR(100) NULL,
    CONDICION VARCHAR(500) NULL,
    PLANTILLA INT NULL,
    BINDING_FIELD VARCHAR(100) NULL,
    KEY_FIELD CHAR(1) NULL,
    BINDING_TABLE INT NULL,
    IS_PASSWORD CHAR(1) NULL,
    PASSWORD_HIDE CHAR(1) NULL,
    PASSWORD_TABLE INT NULL,
    WEB_SERVICE VARCHAR(255) NULL,
    UNIQUE_FIELD CHAR(1) NULL,
    READ_ONLY CHAR(1) NULL,
    BASE_FIELD FLOAT NULL,
    CVE_STATUS CHAR(1) NULL,
    CVE_FIELD VARCHAR(100) NULL,
    CVE_DOC_FIELD VARCHAR(MAX) NULL,
    CVE_DOC_VALID VARCHAR(MAX) NULL,
    CVE_FUNCTION VARCHAR(MAX) NULL,
    FUNC_VARREDONLY CHAR(1) NULL,
    VALOR_DEFAULT VARCHAR(255) NULL,
    PAG_INDEX INT NULL,
    CVE_VARIABLES INT NULL,
    CVE_FORMAT VARCHAR(100) NULL,
    ACTUALIZA_CHECKA CHAR(1) NULL,
    FUNC_CP_PARAM_INP VARCHAR(MAX) NULL,
    FUNC_CP_PARAM_OUT VARCHAR(MAX) NULL
);

IF OBJECT_ID('DATO_GRL_01', 'U') IS NULL
CREATE TABLE DATO_GRL_01 (
    ID_Dato01 INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Doc INT NULL, Dato_Gen VARCHAR(255) NULL, F_Obs CHAR(1) NULL, C_Dato INT NULL, O_Dato CHAR(1) NULL,
    Coord_X SMALLINT NULL, Coord_Y SMALLINT NULL, Tipo_Sec CHAR(1) NULL, Longitud SMALLINT NULL, Idx_Tab SMALLINT NULL,
    Width SMALLINT NULL, Nom_Col VARCHAR(100) NULL, Cmp_Padre VARCHAR(100) NULL, Cmp_Filtro VARCHAR(500) NULL, Plantilla INT NULL,
    Cmp_Binding VARCHAR(100) NULL, Llave VARCHAR(10) NULL, Tab_Bng INT NULL, Oculto VARCHAR(10) NULL, Unico CHAR(1) NULL,
    Multiple CHAR(1) NULL, SoloLectura VARCHAR(10) NULL, CmpBase CHAR(1) NULL, Rel_Def CHAR(1) NULL, Nombre VARCHAR(100) NULL,
    Documentacion VARCHAR(MAX) NULL, ValidacionEsp VARCHAR(MAX) NULL, FuncionEsp VARCHAR(MAX) NULL, FuncionAutomatica VARCHAR(10) NULL,
    DefValue VARCHAR(255) NULL, HourType BIT NULL, Multilinea BIT NULL, Field_is_Email SMALLINT NULL, Page_Index INT NULL,
    EnvironmentVariable INT NULL, DisplayFormat VARCHAR(100) NULL, ActualizaChecka VARCHAR(10) NULL,
    FunctionInParameters VARCHAR(MAX) NULL, FunctionOutParameters VARCHAR(MAX) NULL
);

IF OBJECT_ID('Num03', 'U') IS NULL
CREATE TABLE Num03 (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Doc INT NULL, Tipo_Sec CHAR(1) NULL, Nombre VARCHAR(100) NULL, DefValue VARCHAR(255) NULL, EnvironmentVariable INT NULL,
    Unico CHAR(1) NULL, DisplayFormat VARCHAR(100) NULL, FunctionInParameters VARCHAR(MAX) NULL, FunctionOutParameters VARCHAR(MAX) NULL
);

IF OBJECT_ID('CONF_NIVEL', 'U') IS NULL
CREATE TABLE CONF_NIVEL (
    IdTablero INT NOT NULL,
    Columna VARCHAR(100) NULL,
    Col_Descri VARCHAR(255) NULL,
    Tipo VARCHAR(20) NULL,
    Orden INT NULL,
    Tablero INT NULL,
    Estatus VARCHAR(10) NULL,
    Ocultar BIT NULL,
    ShowPercentage BIT NULL
);

IF OBJECT_ID('Conf_Variables', 'U') IS NULL
CREATE TABLE Conf_Variables (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Variable VARCHAR(100) NULL,
    Descripcion VARCHAR(255) NULL,
    Tipo_Dato VARCHAR(50) NULL,
    TablaDato VARCHAR(100) NULL,
    Campo VARCHAR(100) NULL,
    Comparativo VARCHAR(20) NULL,
    DefValue VARCHAR(255) NULL,
    Id_Conf INT NULL,
    HelpId INT NULL,
    Tag INT NULL
);

IF OBJECT_ID('TAB_EST', 'U') IS NULL
CREATE TABLE TAB_EST (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CODIGO VARCHAR(100) NULL, DESCRIPCION VARCHAR(255) NULL, TABLA VARCHAR(100) NULL,
    FIELD1 VARCHAR(100) NULL, FIELD2 VARCHAR(100) NULL, FIELD3 VARCHAR(100) NULL, FIELD4 VARCHAR(100) NULL, FIELD5 VARCHAR(100) NULL, FIELD6 VARCHAR(100) NULL,
    TAB_HEADER1 VARCHAR(100) NULL, TAB_HEADER2 VARCHAR(100) NULL, TAB_HEADER3 VARCHAR(100) NULL, TAB_HEADER4 VARCHAR(100) NULL, TAB_HEADER5 VARCHAR(100) NULL, TAB_HEADER6 VARCHAR(100) NULL,
    BOOKID INT NULL, TAB_STATUS INT NULL, FILTER INT NULL
);

IF OBJECT_ID('TEMPLATE_RELATIONS', 'U') IS NULL
CREATE TABLE TEMPLATE_RELATIONS (
    MasterBookId INT NOT NULL,
    SubBookId INT NOT NULL
);

IF OBJECT_ID('TEMPLATE_QUESTION', 'U') IS NULL
CREATE TABLE TEMPLATE_QUESTION (
    TemplateId INT NOT NULL,
    SubBookId INT NOT NULL
);

IF OBJECT_ID('Tb_IDRELACIONAL', 'U') IS NULL
CREATE TABLE Tb_IDRELACIONAL (
    NID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TAB_Ayuda VARCHAR(100) NULL, Cpo_Ayuda VARCHAR(100) NULL, Enc_DetAyuda INT NULL, Tipo_Ayuda CHAR(1) NULL,
    Cve_Bloq INT NULL, Tab_Bloq VARCHAR(100) NULL, Num_Doc INT NULL, TipoSec VARCHAR(10) NULL, Enc_Det INT NULL,
    Campo VARCHAR(100) NULL, DATO INT NULL
);

-- The register of blocking documents that INSERTAR_IDBLOQUEADOR and ACTUALIZA_IDBLOQUEADOR keep.
IF OBJECT_ID('Tb_IDBLOQUEADOR', 'U') IS NULL
CREATE TABLE Tb_IDBLOQUEADOR (
    CVE_BLOQ INT NOT NULL,
    NUM_DOC INT NOT NULL,
    CVE_ENC INT NULL
);

IF OBJECT_ID('INSERTAR_IDBLOQUEADOR', 'P') IS NULL
EXEC('CREATE PROCEDURE INSERTAR_IDBLOQUEADOR @CVE_BLOQ INT, @NUM_DOC INT AS
    INSERT INTO Tb_IDBLOQUEADOR (CVE_BLOQ, NUM_DOC) VALUES (@CVE_BLOQ, @NUM_DOC)');

IF OBJECT_ID('ACTUALIZA_IDBLOQUEADOR', 'P') IS NULL
EXEC('CREATE PROCEDURE ACTUALIZA_IDBLOQUEADOR @Num_Bloq INT, @NUM_DOC INT, @Cve_Enc INT AS
    UPDATE Tb_IDBLOQUEADOR SET CVE_ENC = @Cve_Enc WHERE CVE_BLOQ = @Num_Bloq AND NUM_DOC = @NUM_DOC');

IF OBJECT_ID('CON_NOTAS', 'U') IS NULL
CREATE TABLE CON_NOTAS (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TabName VARCHAR(100) NULL,
    Num_Doc INT NULL,
    Nota VARCHAR(MAX) NULL
);

IF OBJECT_ID('CON_NOTAS_CAMPO', 'U') IS NULL
CREATE TABLE CON_NOTAS_CAMPO (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CVE_BLOQ INT NULL,
    Num_Doc INT NULL,
    Campo VARCHAR(100) NULL,
    Tipo_Sec CHAR(1) NULL,
    Renglon INT NULL,
    Nota VARCHAR(MAX) NULL
);

IF OBJECT_ID('SESSVARS_HDR', 'U') IS NULL
CREATE TABLE SESSVARS_HDR (
    Session_Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Create_Date DATETIME NULL,
    Session_Status SMALLINT NULL,
    Create_User VARCHAR(50) NULL
);

IF OBJECT_ID('SESSVARS_DET', 'U') IS NULL
CREATE TABLE SESSVARS_DET (
    SESSION_ID INT NOT NULL,
    VAR_NAME VARCHAR(100) NOT NULL,
    VAR_VALUE VARCHAR(MAX) NULL
);

-- eBOOK reports, workspaces and imports: report definitions (CLS_BaseConf_ReportesDAL, CLS_CONF_REPORTES), report questions, subsets, saved workspaces.
IF OBJECT_ID('REPORTES', 'U') IS NULL
CREATE TABLE REPORTES (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NOMBRE VARCHAR(100) NULL,
    DESCRIPCION VARCHAR(500) NULL,
    TIPO_REPORTE INT NULL,
    CONFIGURACION VARCHAR(MAX) NULL,
    ES_BASICO BIT NULL,
    SQL_STATEMENT VARCHAR(MAX) NULL,
    REPORTE_EX BIT NULL,
    BOOK_WORKSPACE_ID INT NULL,
    STORED_PROCEDURE VARCHAR(128) NULL,
    ACTIVO INT NULL,
    TEMPLATE_COMUN BIT NULL,
    XLS BIT NULL,
    XML BIT NULL,
    MAIL_HELP_ID INT NULL,
    ACTUALIZAR_PORCHK BIT NULL
);

IF OBJECT_ID('REPT_REPORTES', 'U') IS NULL
CREATE TABLE REPT_REPORTES (
    Rept_Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Rept_Nombre VARCHAR(100) NULL,
    Rept_Cadena VARCHAR(4000) NULL,
    Rept_Cadena2 VARCHAR(4000) NULL,
    Rept_Cadena3 VARCHAR(4000) NULL,
    Rept_Basico BIT NULL,
    Rept_Sql VARCHAR(4000) NULL,
    Rept_Sql2 VARCHAR(4000) NULL,
    Rept_Sql3 VARCHAR(4000) NULL,
    Rept_ReporteX BIT NULL,
    Rept_Tablero INT NULL,
    Rept_StoredProc VARCHAR(128) NULL,
    Rept_Estatus VARCHAR(10) NULL,
    Rept_Common_Template BIT NULL,
    Rept_GenerateXLS BIT NULL,
    Rept_GenerateXML BIT NULL,
    Rept_IdHelpMail INT NULL
);

IF OBJECT_ID('TIPOP_TIPO_PREGUNTAS', 'U') IS NULL
CREATE TABLE TIPOP_TIPO_PREGUNTAS (
    TIPOP_ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TIPOP_REPORTE INT NULL
);

IF OBJECT_ID('PREG_PREGUNTAS', 'U') IS NULL
CREATE TABLE PREG_PREGUNTAS (
    Preg_Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Preg_TipoPreg_Id INT NULL
);

IF OBJECT_ID('TRP_REPORTS_QUESTIONS', 'U') IS NULL
CREATE TABLE TRP_REPORTS_QUESTIONS (
    PROMPT_INDEX INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    REPORT_ID INT NULL,
    FIELD_NAME VARCHAR(100) NULL,
    FILTER_PROMPT VARCHAR(255) NULL,
    FIELD_TYPE VARCHAR(50) NULL,
    FIELD_TABLE VARCHAR(128) NULL,
    LABEL VARCHAR(100) NULL,
    PANEL_ID VARCHAR(50) NULL,
    DEFAULT_VALUE VARCHAR(255) NULL,
    FIELD_ORDER INT NULL,
    ENVIRONMENT_VARIABLE INT NULL,
    OBLIGATORY BIT NULL,
    [ReadOnly] BIT NULL,
    FILTRO_PADRE VARCHAR(255) NULL,
    MULTIPLE BIT NULL,
    LISTCOLUMN VARCHAR(100) NULL
);

IF OBJECT_ID('WS_Repository', 'U') IS NULL
CREATE TABLE WS_Repository (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    WsReport_Id INT NULL,
    User_Ini VARCHAR(10) NULL,
    Chain1 VARCHAR(2000) NULL,
    Chain2 VARCHAR(2000) NULL,
    Chain3 VARCHAR(2000) NULL,
    SqlStatement1 VARCHAR(2000) NULL,
    SqlStatement2 VARCHAR(2000) NULL,
    SqlStatement3 VARCHAR(2000) NULL,
    Actual_Prompts VARCHAR(2000) NULL,
    Filter_Selection VARCHAR(2000) NULL,
    Aditional_Info1 VARCHAR(2000) NULL,
    Aditional_Info2 VARCHAR(2000) NULL,
    Aditional_Info3 VARCHAR(2000) NULL
);

-- Internal book SubSet_Sist (CLS_Subset): a subset per header row, its processes in the detail.
IF OBJECT_ID('iSubSet', 'U') IS NULL
CREATE TABLE iSubSet (
    Id_Subset INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cod_Subset VARCHAR(50) NULL,
    Nam_Subset VARCHAR(100) NULL,
    Tit_Subset VARCHAR(255) NULL,
    Tip_Fuente INT NULL,
    Id_Fuente INT NULL,
    Id_Filtro INT NULL,
    Per_Nuevo INT NULL,
    Per_Editar INT NULL,
    Per_Borrar INT NULL,
    Per_Editar_Grid INT NULL,
    Btn_Excel INT NULL,
    Btn_Email INT NULL,
    Btn_Vista INT NULL,
    Sel_Multiple INT NULL,
    Plantilla_Email INT NULL,
    Solo_Lectura INT NULL,
    Id_Ciclo_Firmas INT NULL,
    Permiso_Adm INT NULL,
    Genera_Archivo INT NULL,
    Tip_Fuente_Det INT NULL,
    Id_Fuente_Det INT NULL,
    Fuente_Det INT NULL,
    Cpo_Rel_Det VARCHAR(100) NULL,
    Cpo_Rel_Enc VARCHAR(100) NULL,
    Erased INT NOT NULL DEFAULT 0
);
-- The book columns that CLS_Subset.GetSimpleHelpTableActualizarProyectobyBiblioteca reads.
IF NOT EXISTS (SELECT * FROM sys.columns WHERE object_id = OBJECT_ID('iSubSet') AND name = 'Id_Libro')
ALTER TABLE iSubSet ADD Id_Libro INT NULL, Nam_Libro VARCHAR(100) NULL, Tit_Libro VARCHAR(255) NULL, Par_Fte_Libro_Det INT NULL, Ord_Libro INT NULL;

IF OBJECT_ID('iSubSet_Det', 'U') IS NULL
CREATE TABLE iSubSet_Det (
    Id_Subset_Proceso INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Id_Subset INT NULL,
    Nom_Proceso VARCHAR(100) NULL,
    Ruta_Proceso VARCHAR(500) NULL,
    Par_Proceso VARCHAR(500) NULL,
    Act_Despues INT NULL,
    Visible INT NULL
);

IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'SubSet_Sist')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName, DdbDetailTableName) VALUES ('SubSet_Sist', 'iSubSet', 'iSubSet_Det');

-- Workspaces (CLS_WSMAXDETAIL, CLS_WorkSpace): the max-detail rows sit in the table that Afuser_L names; tBOOK, tBOOKM and tREPM describe the workspace tables.
IF OBJECT_ID('Afuser_L', 'U') IS NULL
CREATE TABLE Afuser_L (
    EncTabName VARCHAR(128) NULL,
    EncFldTab VARCHAR(128) NULL
);

IF OBJECT_ID('iWSMaxDetail', 'U') IS NULL
CREATE TABLE iWSMaxDetail (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DateI DATETIME NULL,
    UserI VARCHAR(10) NULL,
    DateU DATETIME NULL,
    UserU VARCHAR(10) NULL,
    WS_Id INT NULL,
    DetailBookId INT NULL,
    DetailViewId INT NULL,
    NumDocColumn VARCHAR(128) NULL
);

IF NOT EXISTS (SELECT * FROM Afuser_L)
INSERT INTO Afuser_L (EncTabName, EncFldTab) VALUES ('iWSMaxDetail', 'WS_Id');

IF OBJECT_ID('tBOOK', 'U') IS NULL
CREATE TABLE tBOOK (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre VARCHAR(100) NULL,
    TableNameM VARCHAR(128) NULL,
    MaxIndPerDoc INT NULL,
    MaxIndFolder VARCHAR(128) NULL
);

IF NOT EXISTS (SELECT * FROM tBOOK WHERE Nombre = 'WSMaxDetail_Sist')
INSERT INTO tBOOK (Nombre) VALUES ('WSMaxDetail_Sist');

IF OBJECT_ID('tBOOKM', 'U') IS NULL
CREATE TABLE tBOOKM (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TableName VARCHAR(128) NULL,
    Nombre VARCHAR(100) NULL,
    Estado INT NULL,
    MaxAllowedLevels INT NULL
);

IF OBJECT_ID('tREPM', 'U') IS NULL
CREATE TABLE tREPM (
    MaxIndexFolder VARCHAR(128) NULL,
    MaxIndexUser VARCHAR(10) NULL,
    MaxIndexLevels INT NULL
);

-- Virtual books (CLS_Conf_TransfVirtual, CLS_FileVirtualConf, CLS_FILE_VIRTUAL_CNF_DATA): external-source settings and the column setup of imported files.
IF OBJECT_ID('Conf_TransfVirtual', 'U') IS NULL
CREATE TABLE Conf_TransfVirtual (
    Id_ INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    cve_Bloq INT NULL,
    Servidor VARCHAR(255) NULL,
    Usuario VARCHAR(100) NULL,
    Pass VARCHAR(100) NULL,
    [DataBase] VARCHAR(128) NULL,
    Tbl_Schema VARCHAR(128) NULL,
    Tbl VARCHAR(128) NULL,
    Key_Col VARCHAR(128) NULL,
    Tbl_Equiv VARCHAR(128) NULL,
    Stor_Proc VARCHAR(128) NULL,
    AvanceAct INT NULL,
    Replicar INT NULL,
    UseFile INT NULL,
    FileName VARCHAR(500) NULL,
    WorkSheet VARCHAR(128) NULL,
    Service_Name VARCHAR(128) NULL,
    Protocolo VARCHAR(20) NULL,
    Puerto INT NULL,
    ProveedorBD INT NULL
);

IF OBJECT_ID('confbloq', 'U') IS NULL
CREATE TABLE confbloq (
    id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Bloq INT NULL,
    Id_Doc INT NULL,
    Hoja_Trabajo VARCHAR(128) NULL,
    Des_Bloq VARCHAR(255) NULL,
    Ult_Import DATETIME NULL,
    Ult_Archivo VARCHAR(500) NULL,
    Inc_Col VARCHAR(2) NULL,
    Nom_Col VARCHAR(128) NULL,
    Tip_Col VARCHAR(50) NULL,
    Key_Col VARCHAR(2) NULL,
    Org_Col VARCHAR(128) NULL
);

IF OBJECT_ID('BOOK_VIRTUAL_COLUMN_CONF', 'U') IS NULL
CREATE TABLE BOOK_VIRTUAL_COLUMN_CONF (
    COLUMN_CODE INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BOOK_CODE INT NULL DEFAULT -1,
    TEMPLATE_CODE INT NULL,
    BOOK_NAME VARCHAR(100) NULL,
    WORKSHEET_NAME VARCHAR(128) NULL,
    LAST_IMPORT_DATE DATETIME NULL,
    LAST_FILE_IMPORTED VARCHAR(500) NULL,
    INCLUIDO VARCHAR(2) NULL,
    COLUMN_NAME VARCHAR(128) NULL,
    COLUMN_TYPE VARCHAR(50) NULL,
    COLUMN_KEY VARCHAR(2) NULL DEFAULT 'N',
    ORIGINAL_NAME VARCHAR(128) NULL
);

-- Internal book HdrDetImport_Sist (CLS_HEADERDETAIL_IMPORT): an import configuration per header row, its field pairs in the detail; eBOOK_ImportHeader numbers the imports.
IF OBJECT_ID('iHdrDetImport', 'U') IS NULL
CREATE TABLE iHdrDetImport (
    DbeSetfBook INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DbeInsertador VARCHAR(10) NULL,
    DbeFecha DATETIME NULL,
    DbeHdrBook INT NULL,
    DbeHdrDetail INT NULL,
    DbeImportTemplateBook INT NULL,
    DbeImportDelete INT NULL
);

IF OBJECT_ID('iHdrDetImport_Det', 'U') IS NULL
CREATE TABLE iHdrDetImport_Det (
    DbeSetfBook INT NULL,
    DbeInsertador VARCHAR(10) NULL,
    DbeFecha DATETIME NULL,
    DbeFieldValueType VARCHAR(20) NULL,
    DbeFieldName VARCHAR(128) NULL,
    DbeImportFieldName VARCHAR(128) NULL,
    DbeImportDelete INT NULL
);

IF NOT EXISTS (SELECT * FROM eBOOK_DataDictionaryBooks WHERE DdbName = 'HdrDetImport_Sist')
INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName, DdbDetailTableName) VALUES ('HdrDetImport_Sist', 'iHdrDetImport', 'iHdrDetImport_Det');

IF OBJECT_ID('eBOOK_ImportHeader', 'U') IS NULL
CREATE TABLE eBOOK_ImportHeader (
    ImportId INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DbeImportTemplateBook INT NULL
);

-- Welravia: CLS_MenuPermitions.GetMenuAll lists the menu nodes of the system database with NIVMEN00_FillAll.
IF OBJECT_ID('NIVMEN00', 'U') IS NULL
CREATE TABLE NIVMEN00 (
    CODIGONIVMEN INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CODPADRE INT NULL,
    CODIGO NVARCHAR(50) NULL,
    NOMBRE NVARCHAR(100) NULL,
    DESCRIPCIONNOM NVARCHAR(255) NULL,
    ACTIVO BIT NULL,
    CODSISTEMA INT NULL,
    PERMITEPOST INT NULL,
    ISBOTON BIT NULL,
    CODIGOPROG NVARCHAR(50) NULL,
    UNIQUENAME NVARCHAR(100) NULL,
    FECHAMODI DATETIME NULL,
    USUARIOMODI NVARCHAR(50) NULL
);
IF OBJECT_ID('NIVMEN00_FillAll', 'P') IS NULL
EXEC('CREATE PROCEDURE NIVMEN00_FillAll AS SELECT * FROM NIVMEN00');

-- DefaultBooks, Facturak, Datasets: the default books' tables, registered under their book names.
IF OBJECT_ID('eVisit', 'U') IS NULL
CREATE TABLE eVisit (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IPAddress7 VARCHAR(50) NULL,
    UsuarioId7 INT NULL,
    Consultable BIT NOT NULL DEFAULT 1
);

IF OBJECT_ID('eSucurOrders', 'U') IS NULL
CREATE TABLE eSucurOrders (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    nombre VARCHAR(150) NULL,
    domical VARCHAR(150) NULL,
    numext VARCHAR(20) NULL,
    numint VARCHAR(20) NULL,
    colcal VARCHAR(100) NULL,
    locali VARCHAR(100) NULL,
    desmun VARCHAR(100) NULL,
    codpos INT NULL,
    idestado INT NULL,
    email VARCHAR(100) NULL,
    nrfcal VARCHAR(30) NULL,
    telcal VARCHAR(30) NULL,
    telcal1 VARCHAR(30) NULL
);

IF OBJECT_ID('eCountry', 'U') IS NULL
CREATE TABLE eCountry (
    empais_Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    empais_Name VARCHAR(100) NULL,
    empais_Abbr VARCHAR(10) NULL
);

IF OBJECT_ID('eFact_CompanyInfo', 'U') IS NULL
CREATE TABLE eFact_CompanyInfo (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KEY_FIELD INT NOT NULL DEFAULT 1,
    NAME1 VARCHAR(200) NULL,
    KNAME VARCHAR(200) NULL,
    RFC VARCHAR(20) NULL,
    PATH VARCHAR(150) NULL,
    NUMEXT VARCHAR(20) NULL,
    NUMINT VARCHAR(20) NULL,
    DISTRITO VARCHAR(100) NULL,
    MUNICIPIO VARCHAR(100) NULL,
    CIUDAD VARCHAR(100) NULL,
    DEPTO VARCHAR(100) NULL,
    PAIS VARCHAR(100) NULL,
    CodigoPais INT NULL,
    ZIP INT NULL,
    REF VARCHAR(200) NULL,
    TELF1 VARCHAR(30) NULL,
    TELFX VARCHAR(30) NULL,
    FAX VARCHAR(30) NULL,
    EMAIL VARCHAR(100) NULL,
    WEBADD VARCHAR(150) NULL
);

IF OBJECT_ID('Sys_CompaniaTemplate', 'U') IS NULL
CREATE TABLE Sys_CompaniaTemplate (
    RowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Rfc_Emisor VARCHAR(20) NULL,
    Nombre_Emisor VARCHAR(200) NULL,
    EmisorCalle VARCHAR(150) NULL,
    EmisorNoExterior VARCHAR(20) NULL,
    EmisorNoInterior VARCHAR(20) NULL,
    EmisorColonia VARCHAR(100) NULL,
    EmisorLocalidad VARCHAR(100) NULL,
    EmisorMunicipio VARCHAR(100) NULL,
    EmisorEstado VARCHAR(100) NULL,
    EmisorPais VARCHAR(100) NULL,
    EmisorCodigoPostal VARCHAR(10) NULL,
    EmisorReferencia VARCHAR(200) NULL,
    EmisorTelefono VARCHAR(30) NULL
);

IF OBJECT_ID('RecepcionPagosCuenta', 'U') IS NULL
CREATE TABLE RecepcionPagosCuenta (
    CONSECUTIVO INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    Descripcion VARCHAR(255) NULL,
    CuentaContable VARCHAR(50) NULL,
    CuentaManifiesto VARCHAR(50) NULL
);

IF OBJECT_ID('eFacturasElectronicas', 'U') IS NULL
CREATE TABLE eFacturasElectronicas (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Folio VARCHAR(50) NULL,
    UUID VARCHAR(50) NULL,
    OperationBookId INT NULL,
    OperationId INT NULL
);

IF OBJECT_ID('eEmployee', 'U') IS NULL
CREATE TABLE eEmployee (
    A17 INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    A04 VARCHAR(100) NULL,
    A09 VARCHAR(100) NULL,
    A115 VARCHAR(100) NULL,
    A15 VARCHAR(100) NULL,
    A19 VARCHAR(100) NULL,
    A20 VARCHAR(100) NULL,
    A22 VARCHAR(100) NULL,
    A26 VARCHAR(100) NULL,
    A29 VARCHAR(100) NULL,
    A34 VARCHAR(100) NULL,
    A39 VARCHAR(100) NULL,
    A40 VARCHAR(100) NULL,
    A41 VARCHAR(100) NULL,
    A47 VARCHAR(100) NULL,
    A54 VARCHAR(100) NULL,
    A56 VARCHAR(100) NULL,
    A42 DATETIME NULL,
    PROC2 VARCHAR(100) NULL,
    PROC15 VARCHAR(100) NULL,
    PROC16 VARCHAR(100) NULL,
    PROC18 VARCHAR(100) NULL,
    PROC21 VARCHAR(100) NULL,
    PROC25 VARCHAR(100) NULL,
    PROC33 VARCHAR(100) NULL,
    PROC34 VARCHAR(100) NULL,
    PROC38 VARCHAR(100) NULL,
    PROC39 VARCHAR(100) NULL,
    PROC40 VARCHAR(100) NULL,
    PROC7 DECIMAL(18,2) NULL,
    PROC29 DECIMAL(18,2) NULL,
    PROC22 BIT NULL
);

IF OBJECT_ID('eEmployeeUser', 'U') IS NULL
CREATE TABLE eEmployeeUser (
    Clave INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserName VARCHAR(100) NULL,
    Pass VARCHAR(100) NULL,
    Nombre VARCHAR(150) NULL,
    RFC VARCHAR(20) NULL,
    Numeroempleado VARCHAR(30) NULL,
    ClaveSupplier INT NULL,
    Puesto VARCHAR(100) NULL,
    Calle VARCHAR(150) NULL,
    Colonia VARCHAR(100) NULL,
    Ciudad VARCHAR(100) NULL,
    CP VARCHAR(10) NULL,
    clavestate INT NULL,
    Email VARCHAR(100) NULL,
    Telefono VARCHAR(30) NULL,
    Telefono2 VARCHAR(30) NULL,
    Extension VARCHAR(10) NULL,
    fax VARCHAR(30) NULL,
    FaxExtension VARCHAR(10) NULL,
    activo INT NULL,
    QuienDecide INT NULL,
    ClaveNiveles VARCHAR(100) NULL,
    Empresa VARCHAR(150) NULL,
    Notas VARCHAR(500) NULL,
    AdminUser INT NULL,
    Clavecompaniamanager INT NULL,
    NombreCompaniamanager VARCHAR(150) NULL
);

IF OBJECT_ID('eProductCategory', 'U') IS NULL
CREATE TABLE eProductCategory (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codigo VARCHAR(50) NULL,
    Nombre VARCHAR(100) NULL,
    Descripcion VARCHAR(255) NULL,
    IdPadre INT NULL,
    Estado INT NULL,
    Deleted INT NOT NULL DEFAULT 0
);

IF OBJECT_ID('ePoliza', 'U') IS NULL
CREATE TABLE ePoliza (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdBook INT NULL,
    cFechaRegis DATETIME NULL,
    cActivo INT NULL,
    cRegisMod VARCHAR(10) NULL,
    cDELETED INT NOT NULL DEFAULT 0,
    Deleted INT NOT NULL DEFAULT 0,
    GUARDADO INT NULL,
    cOrigen VARCHAR(20) NULL,
    cCveEmpresa VARCHAR(20) NULL,
    cCveBusqueda1 VARCHAR(50) NULL,
    cCveBusqueda2 VARCHAR(50) NULL,
    cEstatus VARCHAR(10) NULL,
    cCveCuenta VARCHAR(50) NULL,
    cCveDepto VARCHAR(20) NULL,
    cNumCliente VARCHAR(50) NULL,
    cEstatusDet VARCHAR(10) NULL,
    cTipoMov VARCHAR(10) NULL,
    cCveFlujo VARCHAR(20) NULL,
    cRFC VARCHAR(20) NULL,
    cVersionXML VARCHAR(10) NULL,
    cMoneda VARCHAR(10) NULL,
    cDescuenta VARCHAR(255) NULL,
    cReferencia VARCHAR(255) NULL,
    cReferenciaAux VARCHAR(255) NULL,
    cFuente VARCHAR(50) NULL,
    cFechaAfectac DATETIME NULL,
    cFechaCptoDocto DATETIME NULL,
    cFecha_Entrada DATETIME NULL,
    cFolioPoliza INT NULL,
    cNumeroPoliza INT NULL,
    cPeriodoCapt INT NULL,
    cTransaccion INT NULL,
    cCargo DECIMAL(18,2) NULL,
    cAbono DECIMAL(18,2) NULL,
    cFolioDeRef VARCHAR(50) NULL,
    cPeriodo INT NULL,
    cEjercicio INT NULL,
    nMesSinfExport INT NULL,
    cTipoDoc INT NULL,
    cFolio INT NULL,
    cCodProv INT NULL,
    IdInvert INT NULL,
    nMontoXML DECIMAL(18,2) NULL,
    nIdGrupoXML INT NULL,
    nIdProcImportacion INT NULL,
    cParidad DECIMAL(18,6) NULL,
    CopaConceptoServicio VARCHAR(100) NULL,
    IsEditedOrCreated INT NULL,
    cMotivoEdicion VARCHAR(255) NULL
);

IF OBJECT_ID('INVERT', 'U') IS NULL
CREATE TABLE INVERT (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Uuid VARCHAR(50) NULL,
    cFolioPoliza VARCHAR(50) NULL,
    nEjerc INT NULL,
    CMes INT NULL
);

IF OBJECT_ID('eMatricula', 'U') IS NULL
CREATE TABLE eMatricula (
    Nombre VARCHAR(100) NOT NULL PRIMARY KEY,
    Valor INT NOT NULL
);

-- The next folio of a named sequence (CLS_MatriculaDal records the one taken).
IF OBJECT_ID('dbo.getNextSeq', 'FN') IS NULL
EXEC('CREATE FUNCTION dbo.getNextSeq (@Nombre VARCHAR(100)) RETURNS INT AS BEGIN RETURN ISNULL((SELECT Valor FROM eMatricula WHERE Nombre = @Nombre), 0) + 1 END');

-- What is left to pay of an invoice: charges less payments of its live journal lines (account, series when given, number).
IF OBJECT_ID('dbo.getSaldoFactura', 'FN') IS NULL
EXEC('CREATE FUNCTION dbo.getSaldoFactura (@CveCtaCliente VARCHAR(50), @SerieReferencia VARCHAR(50), @NumeroReferencia VARCHAR(50)) RETURNS DECIMAL(18,2) AS BEGIN
RETURN ISNULL((SELECT SUM(ISNULL(cCargo, 0) - ISNULL(cAbono, 0)) FROM ePoliza WHERE cDELETED = 0 AND Deleted = 0 AND cCveCuenta = @CveCtaCliente
    AND cFolioDeRef = @NumeroReferencia AND (@SerieReferencia IS NULL OR cNumCliente = @SerieReferencia)), 0) END');

-- A book's registry record, with its last folio.
IF OBJECT_ID('dbo.getBookRecord2', 'IF') IS NULL
EXEC('CREATE FUNCTION dbo.getBookRecord2 (@BookId INT) RETURNS TABLE AS RETURN (SELECT BLOQID, BLOQDS, BLOQACT FROM CONF_CTL_BLOQUE WHERE BLOQID = @BookId)');

-- Releases the documents of a book that were assigned to be filled.
IF OBJECT_ID('dbo.removeBookRecordAssigned', 'P') IS NULL
EXEC('CREATE PROCEDURE dbo.removeBookRecordAssigned @BookId INT AS DELETE FROM CONF_CTL_DOCSTOFILL_BODY WHERE bookId = @BookId');

IF OBJECT_ID('eCuentaContable', 'U') IS NULL
CREATE TABLE eCuentaContable (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CveCtaContable VARCHAR(50) NULL,
    Descripcion VARCHAR(255) NULL,
    TipoCuenta INT NULL,
    NivelSum INT NULL,
    CategoriaCuenta VARCHAR(20) NULL,
    CveCtaEquivalencia VARCHAR(50) NULL,
    CodAgrupacionSAT VARCHAR(20) NULL,
    CodigoBancoSAT VARCHAR(20) NULL,
    CtaBeneficiario VARCHAR(50) NULL,
    IdCuentaPadre INT NULL,
    Nivel1 VARCHAR(50) NULL,
    Nivel2 VARCHAR(50) NULL,
    Nivel3 VARCHAR(50) NULL,
    Nivel4 VARCHAR(50) NULL,
    Nivel5 VARCHAR(50) NULL,
    Nivel6 VARCHAR(50) NULL,
    Nivel7 VARCHAR(50) NULL,
    Nivel8 VARCHAR(50) NULL,
    TextoNivel1 VARCHAR(255) NULL,
    TextoNivel2 VARCHAR(255) NULL,
    TextoNivel3 VARCHAR(255) NULL,
    TextoNivel4 VARCHAR(255) NULL,
    TextoNivel5 VARCHAR(255) NULL,
    TextoNivel6 VARCHAR(255) NULL,
    TextoNivel7 VARCHAR(255) NULL,
    TextoNivel8 VARCHAR(255) NULL,
    EsDolares INT NULL,
    CveCtaComplementaria VARCHAR(50) NULL
);

IF OBJECT_ID('eTiposCtaPrim', 'U') IS NULL
CREATE TABLE eTiposCtaPrim (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AltTableName VARCHAR(128) NULL,
    FkTableName VARCHAR(128) NULL
);

IF OBJECT_ID('eBookTables', 'U') IS NULL
CREATE TABLE eBookTables (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BookID INT NULL,
    ParentTableDetailId INT NULL,
    TableDetailName VARCHAR(128) NULL,
    Titulo VARCHAR(255) NULL,
    FilterSQL VARCHAR(1000) NULL
);

-- The client master (book eClient) and the catalogues its searches join.
IF OBJECT_ID('U104_MT_n_Cliente', 'U') IS NULL
CREATE TABLE U104_MT_n_Cliente (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    cxp_banco_extranjero_destino_SAT VARCHAR(50) NULL,
    Cxp_BANCO_de_destino_servnac_SAT VARCHAR(50) NULL,
    Clave_Clte_en_UNL VARCHAR(50) NULL,
    Clave_Prov_en_UNL VARCHAR(50) NULL,
    Cxp_CD_CUENTA_destino_SAT VARCHAR(50) NULL,
    CALLE VARCHAR(150) NULL,
    CLAVE VARCHAR(50) NULL,
    Codigo_Postal VARCHAR(10) NULL,
    COLONIA VARCHAR(100) NULL,
    ComercialId INT NULL,
    Cxc_ComercialId INT NULL,
    Control_Interno VARCHAR(50) NULL,
    CoreBusiness INT NULL,
    Cuenta_Contable VARCHAR(50) NULL,
    CLAVE_EJECUTIVO VARCHAR(50) NULL,
    CVE_FLUJO_PAGOS_CLIENTES INT NULL,
    CVE_FLUJO_PAGOS_PROVEEDORES INT NULL,
    Departamento VARCHAR(50) NULL,
    Descripcion_de_Cuenta_Contable VARCHAR(255) NULL,
    Descripcion_Departamento VARCHAR(255) NULL,
    DiasCredito INT NULL,
    EjecutivoId INT NULL,
    EMAIL VARCHAR(100) NULL,
    EmpresaPadre INT NULL,
    ESTADO VARCHAR(100) NULL,
    Etiqueta VARCHAR(100) NULL,
    Cxp_Forma_Pago VARCHAR(50) NULL,
    Fax_gral VARCHAR(30) NULL,
    Grupo VARCHAR(50) NULL,
    IdEstado INT NULL,
    IsActive INT NOT NULL DEFAULT 1,
    LOCALIDAD VARCHAR(100) NULL,
    MarketSegmentId INT NULL,
    MUNICIPIO VARCHAR(100) NULL,
    Cxp_num_cuenta_pagos_SAT VARCHAR(50) NULL,
    NO_EXTERIOR VARCHAR(20) NULL,
    NO_INTERIOR VARCHAR(20) NULL,
    NOMBRE_COMERCIAL VARCHAR(200) NULL,
    Observaciones VARCHAR(1000) NULL,
    PAIS VARCHAR(100) NULL,
    Cxc_Pais_Id INT NULL,
    RFC VARCHAR(20) NULL,
    RFCType INT NULL,
    RAZON_SOCIAL VARCHAR(200) NULL,
    REFERENCIA VARCHAR(200) NULL,
    Regimen_Fiscal_Receptor VARCHAR(10) NULL,
    Status INT NULL,
    Telefono VARCHAR(30) NULL,
    Telefono2 VARCHAR(30) NULL,
    ValidaCtaContable INT NULL,
    ValInterna VARCHAR(50) NULL,
    Web VARCHAR(150) NULL,
    CLIENTE_ID INT NULL
);
IF OBJECT_ID('U104_MT_n_Cliente_Id', 'TR') IS NULL
EXEC('CREATE TRIGGER U104_MT_n_Cliente_Id ON U104_MT_n_Cliente AFTER INSERT AS UPDATE U104_MT_n_Cliente SET CLIENTE_ID = Id WHERE Id IN (SELECT Id FROM inserted)');

IF OBJECT_ID('U104_MTE_Estado', 'U') IS NULL
CREATE TABLE U104_MTE_Estado (
    IdEstado INT NOT NULL PRIMARY KEY,
    Estado VARCHAR(100) NULL
);

IF OBJECT_ID('U111_MTE_Pais', 'U') IS NULL
CREATE TABLE U111_MTE_Pais (
    PaisId INT NOT NULL PRIMARY KEY,
    PaisNom VARCHAR(100) NULL,
    Descripcion VARCHAR(255) NULL
);

IF OBJECT_ID('U072_MTE_COMERCIAL', 'U') IS NULL
CREATE TABLE U072_MTE_COMERCIAL (
    ID INT NOT NULL PRIMARY KEY,
    Nombre_Comercial VARCHAR(200) NULL
);

IF OBJECT_ID('eEmpresa', 'U') IS NULL
CREATE TABLE eEmpresa (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Empresa_id INT NULL,
    Nombre VARCHAR(200) NULL,
    Presupuesto DECIMAL(18,2) NULL
);

IF OBJECT_ID('ePath', 'U') IS NULL
CREATE TABLE ePath (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Path_ENTIDADESADMON VARCHAR(50) NULL,
    Descripcion VARCHAR(255) NULL
);

IF OBJECT_ID('eProduct', 'U') IS NULL
CREATE TABLE eProduct (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NUM_DOC INT NULL,
    Codigo VARCHAR(50) NULL,
    Nombre VARCHAR(200) NULL,
    Descripcion VARCHAR(500) NULL,
    IdCategoria INT NULL,
    Precio DECIMAL(18,4) NULL,
    Impuesto DECIMAL(18,4) NULL,
    IdMoneda INT NULL,
    CuentaContable VARCHAR(50) NULL,
    CodigoBarras VARCHAR(50) NULL,
    UnidadMedida VARCHAR(20) NULL,
    FactorConversion VARCHAR(20) NULL,
    ClaveIngrediente VARCHAR(50) NULL,
    RFCProveedor VARCHAR(20) NULL,
    RazonSocialProveedor VARCHAR(200) NULL,
    PrecioMinimo FLOAT NULL,
    PrecioMaximo FLOAT NULL,
    IEPS FLOAT NULL,
    AfectaExistencia VARCHAR(10) NULL,
    ClaveProdServ VARCHAR(20) NULL,
    ClaveUnidad VARCHAR(20) NULL,
    Descuento VARCHAR(20) NULL,
    valida_cta_contable BIT NULL,
    CostoFijo INT NULL,
    CuentaCompaq INT NULL,
    Esrecurrente BIT NULL,
    impuesto_multid INT NULL,
    ObjetoImpuesto VARCHAR(10) NULL
);

IF OBJECT_ID('eCurrency', 'U') IS NULL
CREATE TABLE eCurrency (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codigo VARCHAR(10) NULL,
    Nombre VARCHAR(100) NULL
);

-- The workers (book eTrabajador), kept with the client's entity, and the executives and account statements their reports join.
IF OBJECT_ID('MT005030', 'U') IS NULL
CREATE TABLE MT005030 (
    IdTrab INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Clave VARCHAR(50) NULL,
    RazonSocial VARCHAR(200) NULL,
    NombreComercial VARCHAR(200) NULL,
    RFC VARCHAR(20) NULL,
    RFCType INT NULL,
    Calle VARCHAR(150) NULL,
    NoExterior VARCHAR(20) NULL,
    NoInterior VARCHAR(20) NULL,
    Colonia VARCHAR(100) NULL,
    Localidad VARCHAR(100) NULL,
    Municipio VARCHAR(100) NULL,
    Ciudad VARCHAR(100) NULL,
    Estado VARCHAR(100) NULL,
    IdEstado INT NULL,
    Pais VARCHAR(100) NULL,
    IdPais INT NULL,
    CodigoPostal VARCHAR(10) NULL,
    Referencia VARCHAR(200) NULL,
    Telefono VARCHAR(30) NULL,
    Email VARCHAR(100) NULL,
    Web VARCHAR(150) NULL,
    EmpresaPadre INT NULL,
    IdGiro INT NULL,
    IdEjecutivo INT NULL,
    IdSegmento INT NULL,
    IdEstatus INT NULL,
    IsActive INT NOT NULL DEFAULT 1,
    DiasCredito INT NULL,
    Observaciones VARCHAR(1000) NULL
);

IF OBJECT_ID('eEjecutivo', 'U') IS NULL
CREATE TABLE eEjecutivo (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Nombre VARCHAR(150) NULL,
    Tipo CHAR(1) NULL
);

IF OBJECT_ID('eEstadoCuenta', 'U') IS NULL
CREATE TABLE eEstadoCuenta (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Descripcion VARCHAR(255) NULL
);

INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, NUMPLANT, BLOQSTATUS, ISINTERNAL, HEADER_TABLE_NAME)
SELECT Book, Book, 0, '1', 0, TableName FROM (VALUES
    ('eVisit', 'eVisit'),
    ('eSucurOrders', 'eSucurOrders'),
    ('eCountry', 'eCountry'),
    ('eFact_CompanyInfo', 'eFact_CompanyInfo'),
    ('Sys_CompaniaTemplate', 'Sys_CompaniaTemplate'),
    ('RecepcionPagosCuenta', 'RecepcionPagosCuenta'),
    ('eFacturasElectronicas', 'eFacturasElectronicas'),
    ('eEmployee', 'eEmployee'),
    ('eEmployeeUser', 'eEmployeeUser'),
    ('eProductCategory', 'eProductCategory'),
    ('ePoliza', 'ePoliza'),
    ('eCuentaContable', 'eCuentaContable'),
    ('eTiposCtaPrim', 'eTiposCtaPrim'),
    ('eClient', 'U104_MT_n_Cliente'),
    ('eEmpresa', 'eEmpresa'),
    ('ePath', 'ePath'),
    ('eProduct', 'eProduct'),
    ('eCurrency', 'eCurrency'),
    ('eTrabajador', 'MT005030'),
    ('eEjecutivo', 'eEjecutivo'),
    ('eEstadoCuenta', 'eEstadoCuenta')) AS DefaultBooks (Book, TableName)
WHERE NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = DefaultBooks.Book);

-- Virtual books (CLS_BookVirtual): a numeric field's place and source column in Num03; the access rows of a new virtual book's template and book.
IF NOT EXISTS (SELECT * FROM sys.columns WHERE object_id = OBJECT_ID('Num03') AND name = 'Plantilla')
ALTER TABLE Num03 ADD Coord_X SMALLINT NULL, Coord_Y SMALLINT NULL, Dato_Num VARCHAR(255) NULL, Idx_Tab SMALLINT NULL, Letra VARCHAR(3) NULL, Nom_Col VARCHAR(100) NULL, Plantilla INT NULL;

IF OBJECT_ID('TEMPLATE_ACCESS', 'U') IS NULL
CREATE TABLE TEMPLATE_ACCESS (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Doc INT NULL,
    Cve_Bloq INT NULL,
    Cve_Gru VARCHAR(100) NULL
);

IF OBJECT_ID('BOOK_ACCESS', 'U') IS NULL
CREATE TABLE BOOK_ACCESS (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cve_Bloq INT NULL,
    Cve_Doc INT NULL,
    Cve_Gru VARCHAR(100) NULL
);
