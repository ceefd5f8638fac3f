-- CreateRalriRabase: no objects yet; each area adds the ones its jobs use. One batch, no GO.

-- Internal books part 3 (issue 16): batch senders (CLS_Sender_DAL).
IF OBJECT_ID('Remitentes_Lote', 'U') IS NULL
CREATE TABLE Remitentes_Lote (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code VARCHAR(50) NULL, Email VARCHAR(200) NULL, [Description] VARCHAR(500) NULL,
    Creado_Nombre VARCHAR(50) NULL, Modificado_Nombre VARCHAR(50) NULL
);
