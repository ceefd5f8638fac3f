-- UpgradeRalriRabase: no objects yet; each area adds the ones its jobs use. One batch, no GO.

-- Internal books, part 1 (issue 14): the Minetra tables of the process-run control records and the notification recipients.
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
