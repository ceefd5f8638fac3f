-- CreatePassDatabase: no objects yet; each area adds the ones its jobs use. One batch, no GO.

-- Welravia (issue 10): the users that the audit log reports name, and the users' groups.
IF OBJECT_ID('usuarios', 'U') IS NULL
CREATE TABLE usuarios (ID INT NULL, Nombre NVARCHAR(100) NULL, Puesto NVARCHAR(100) NULL, UserName NVARCHAR(50) NULL);
IF OBJECT_ID('t_permiso07', 'U') IS NULL
CREATE TABLE t_permiso07 (INICPW NVARCHAR(10) NOT NULL, group6 NVARCHAR(50) NOT NULL);
IF OBJECT_ID('DME07INIC', 'P') IS NULL
EXEC('CREATE PROCEDURE DME07INIC @INICPW NVARCHAR(10) AS SELECT INICPW, group6 FROM t_permiso07 WHERE INICPW = @INICPW');
