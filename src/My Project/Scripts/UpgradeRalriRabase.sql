-- UpgradeRalriRabase: no objects yet; each area adds the ones its jobs use. One batch, no GO.

-- Internal books, part 1 (issue 14): the Minetra tables of the process-run control records.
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
