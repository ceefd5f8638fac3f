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

-- DefaultBooks, Facturak, Datasets (issue 13): the default books' tables, registered under their book names.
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

IF OBJECT_ID('TAB_EST', 'U') IS NULL
CREATE TABLE TAB_EST (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CODIGO VARCHAR(100) NULL,
    DESCRIPCION VARCHAR(255) NULL,
    TABLA VARCHAR(128) NULL,
    FIELD1 VARCHAR(128) NULL,
    FIELD2 VARCHAR(128) NULL,
    FIELD3 VARCHAR(128) NULL,
    FIELD4 VARCHAR(128) NULL,
    FIELD5 VARCHAR(128) NULL,
    FIELD6 VARCHAR(128) NULL,
    TAB_HEADER1 VARCHAR(255) NULL,
    TAB_HEADER2 VARCHAR(255) NULL,
    TAB_HEADER3 VARCHAR(255) NULL,
    TAB_HEADER4 VARCHAR(255) NULL,
    TAB_HEADER5 VARCHAR(255) NULL,
    TAB_HEADER6 VARCHAR(255) NULL,
    BOOKID INT NULL,
    TAB_STATUS INT NULL,
    FILTER INT NULL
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

-- The front end's general configuration: the ids of the books its reports read.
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
    FR240010BookId INT NULL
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
    ('iFrontGeneralConfig', 'iFrontGeneralConfig'),
    ('eProduct', 'eProduct'),
    ('eCurrency', 'eCurrency'),
    ('eTrabajador', 'MT005030'),
    ('eEjecutivo', 'eEjecutivo'),
    ('eEstadoCuenta', 'eEstadoCuenta')) AS DefaultBooks (Book, TableName)
WHERE NOT EXISTS (SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDS = DefaultBooks.Book);
