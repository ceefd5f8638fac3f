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

-- eBOOK reports, workspaces and imports (issue 12): report definitions (CLS_BaseConf_ReportesDAL, CLS_CONF_REPORTES), report questions, subsets, saved workspaces.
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

IF OBJECT_ID('FileAttach', 'U') IS NULL
CREATE TABLE FileAttach (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FileName VARCHAR(255) NULL,
    FileSize REAL NULL,
    FileData VARBINARY(MAX) NULL,
    ContentType VARCHAR(100) NULL,
    ProgramSec VARCHAR(50) NULL,
    IdSec INT NULL,
    AttachDate DATETIME NULL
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
