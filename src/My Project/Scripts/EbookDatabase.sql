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

-- Internal books part 3 (issue 16): agenda, schedule configurations, senders, template pages, movement and
-- account types, SQL triggers, layouts, calendars and complementary template controls. Each book is found
-- by its name through eBOOK_DataDictionaryBooks.
IF OBJECT_ID('Agenda_Sistema', 'U') IS NULL
CREATE TABLE Agenda_Sistema (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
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
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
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
