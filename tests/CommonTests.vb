''' <summary>The base data object and the common SQL helpers (SQL text, stored procedures, metadata, backup and restore, tables with progress) against the SQL Server stand-in.</summary>
<Collection("server")>
Public Class CommonTests
    Private ReadOnly Fixture As ServerFixture
    ''' <summary>
    ''' Shared because xUnit builds a new instance for every test. The database and the Items table
    ''' are made only by the first instance, and every later test reuses them.
    ''' </summary>
    Private Shared Cnn As String

    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
        ' The first construction seeds three rows: pen and ink with Kind 1, and pad with Kind 2
        ' and a NULL price. The counts of 3 and 2 asserted below rest on this data.
        If Cnn Is Nothing Then
            Cnn = fixture.NewDatabase("CommonTests")
            SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Items (Id INT IDENTITY(1,1) PRIMARY KEY, Name NVARCHAR(50) NOT NULL, Price DECIMAL(18,2) NULL, Kind INT NULL)", Cnn)
            SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO Items (Name, Price, Kind) VALUES ('pen', 2.50, 1); INSERT INTO Items (Name, Price, Kind) VALUES ('ink', 7.25, 1); INSERT INTO Items (Name, Price, Kind) VALUES ('pad', NULL, 2)", Cnn)
        End If
    End Sub

    <Fact>
    Public Sub BaseDataObjectRunsParameterisedSql()
        Dim Data As New CLS_BaseDataObject()
        ' A new CLS_BaseDataObject starts on the system connection string. The test then repoints
        ' it at the class database.
        Assert.Equal(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString, Data.ConnectionString)
        Data.ConnectionString = Cnn
        ' Names and values are paired by position, so @Price gets 3 and @Name gets "pen", and
        ' exactly one row is updated.
        Assert.Equal(1, Data.ExecuteNonQuery("UPDATE Items SET Price = @Price WHERE Name = @Name", {"@Price", "@Name"}, {3D, "pen"}))
        Assert.Equal(CObj(3D), Data.ExecuteScalar("SELECT Price FROM Items WHERE Name = @Name", {"@Name"}, {"pen"}))
        Dim Table = Data.ExecuteDatatable("SELECT Name, Price FROM Items WHERE Kind = @Kind ORDER BY Name", {"@Kind"}, {1})
        Assert.Equal({"ink", "pen"}, Table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
        ' The DECIMAL(18,2) column keeps its Decimal type through the DataTable fill, and the same
        ' holds for SQLDisconectedSchema further down.
        Assert.Equal(GetType(Decimal), Table.Columns("Price").DataType)
        ' Names and values of different lengths: the command runs without parameters.
        Assert.Throws(Of SqlException)(Function() Data.ExecuteScalar("SELECT @Name", {"@Name", "@Other"}, {"pen"}))
        ' A failed command gives its connection back: with a pool of one, the next call still opens.
        Data.ConnectionString = Cnn & ";Max Pool Size=1;Connect Timeout=2"
        Assert.Throws(Of SqlException)(Function() Data.ExecuteNonQuery("DELETE FROM NoSuchTable", Nothing, Nothing))
        Assert.Throws(Of SqlException)(Function() Data.ExecuteScalar("SELECT Id FROM NoSuchTable", Nothing, Nothing))
        Assert.Throws(Of SqlException)(Function() Data.ExecuteDatatable("SELECT Id FROM NoSuchTable", Nothing, Nothing))
        ' Still 3, because the earlier UPDATE changed a price, not the number of rows.
        Assert.Equal(CObj(3), Data.ExecuteScalar("SELECT COUNT(*) FROM Items", Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub DisconnectedSchemaRunsSqlAndChecksTables()
        Dim Table = SQLDisconectedSchema.ExecuteDatatable("SELECT Name, Price FROM Items WHERE Kind = 2", Cnn)
        Assert.Equal(CObj("pad"), Table.Rows(0)("Name"))
        Assert.Equal(DBNull.Value, Table.Rows(0)("Price"))
        Assert.Equal(GetType(Decimal), Table.Columns("Price").DataType)
        Dim Maximum, Value As Integer
        ' This overload also fills two ByRef counters. For the two Kind 1 rows, the row count,
        ' Maximum and Value all come back as 2.
        Table = SQLDisconectedSchema.ExecuteDatatable("SELECT Name FROM Items WHERE Kind = 1", Cnn, Maximum, Value)
        Assert.Equal({2, 2, 2}, {Table.Rows.Count, Maximum, Value})
        Dim Pool = Cnn & ";Max Pool Size=1;Connect Timeout=2"
        ' Assert.Throws demands the exact type, so SQLDisconectedSchema wraps the server error in
        ' a plain Exception. The two successful calls after it on the one-connection pool show
        ' that the failure freed its connection.
        Assert.Throws(Of Exception)(Function() SQLDisconectedSchema.ExecuteDatatable("SELECT Id FROM NoSuchTable", Pool))
        Assert.Equal(3, SQLDisconectedSchema.ExecuteDatatable("SELECT Name FROM Items ORDER BY Name", Pool, Maximum, Value).Rows.Count)
        Assert.Equal(1, SQLDisconectedSchema.ExecuteDatatable("SELECT 1 AS One", Pool, Maximum, Value).Rows.Count)
        Assert.Equal(CObj(3), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM Items", Cnn))
        ' The third argument is a command timeout in seconds. No row has Kind 9, so the delete
        ' reports 0 affected rows.
        Assert.Equal(0, SQLDisconectedSchema.ExecuteNonQuery("DELETE FROM Items WHERE Kind = 9", Cnn, 30))
        Assert.True(SQLDisconectedSchema.TableExists("Items", Cnn))
        Assert.False(SQLDisconectedSchema.TableExists("NoSuchTable", Cnn))
        Dim Failure = Assert.Throws(Of Exception)(Function() SQLDisconectedSchema.ExecuteScalar("SELECT Nothing FROM NoSuchTable", Cnn))
        ' The message begins with ScalarQueryError formatted with the SQL text and an empty second
        ' argument, so a caller can recognise it by prefix.
        Assert.StartsWith(String.Format(SQLErrorMessages.ScalarQueryError, "SELECT Nothing FROM NoSuchTable", ""), Failure.Message)
        ' Empty SQL text raises an exception instead of returning an empty table.
        Assert.Throws(Of Exception)(Function() SQLDisconectedSchema.ExecuteDatatable("", Cnn))
    End Sub

    <Fact>
    Public Sub DisconnectedSchemaCallsStoredProcedures()
        SQLDisconectedSchema.ExecuteNonQuery("CREATE PROCEDURE ItemsByKind @Kind INT AS SELECT Name FROM Items WHERE Kind = @Kind ORDER BY Name", Cnn)
        SQLDisconectedSchema.ExecuteNonQuery("CREATE PROCEDURE CountItems AS SELECT COUNT(*) FROM Items", Cnn)
        ' The Hashtable maps each parameter name to its value. With @Kind = 1 the procedure
        ' returns ink and pen, with ink first because of its ORDER BY.
        Dim Table = SQLDisconectedSchema.GetTableFromStoredProcedure("ItemsByKind", New Hashtable From {{"@Kind", 1}}, Cnn)
        Assert.Equal(2, Table.Rows.Count)
        Assert.Equal(CObj("ink"), Table.Rows(0)("Name"))
        ' The overload without parameters runs a procedure that takes none; its single cell holds
        ' the count of 3.
        Assert.Equal(CObj(3), SQLDisconectedSchema.GetTableFromStoredProcedure("CountItems", Cnn).Rows(0)(0))
        ' With Nothing for the parameters, ExecuteStoredProcedure returns the first cell of the
        ' result, here the count of 3.
        Assert.Equal(CObj(3), SQLDisconectedSchema.ExecuteStoredProcedure("CountItems", Nothing, Cnn))
        Assert.Throws(Of Exception)(Function() SQLDisconectedSchema.ExecuteStoredProcedure("NoSuchProcedure", Nothing, Cnn))
    End Sub

    <Fact>
    Public Sub SqlFunctionsReadMetadata()
        ' With no filter, the highest Id among the three rows is 3. With "Kind = 1", only Ids 1
        ' and 2 qualify, so it returns 2.
        Assert.Equal(CObj(3), SQLFunctions.GetLastAssignedKey("Items", "Id", Nothing, Cnn))
        Assert.Equal(CObj(2), SQLFunctions.GetLastAssignedKey("Items", "Id", "Kind = 1", Cnn))
        Assert.Throws(Of Exception)(Function() SQLFunctions.GetLastAssignedKey("", "Id", Nothing, Cnn))
        Assert.False(String.IsNullOrEmpty(SQLFunctions.GetSQLServerName(Fixture.Server, ServerFixture.Login, ServerFixture.Password, "CommonTests")))
        Dim Schema = SQLFunctions.GetSchemaColumnTable("Items", Cnn)
        ' The schema table has the four columns of Items in table order, carries the table's name,
        ' and holds no rows.
        Assert.Equal(0, Schema.Rows.Count)
        Assert.Equal({"Id", "Name", "Price", "Kind"}, Schema.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal("Items", Schema.TableName)
        Dim Transaction As New CLS_SqlCommandWithTransaction(Cnn)
        ' The transaction overload reads the same four columns inside an open transaction, which
        ' is rolled back so it ends before the next test.
        Assert.Equal(4, SQLFunctions.GetSchemaColumnTable("Items", Transaction).Columns.Count)
        Transaction.RollBackTransaction()
    End Sub

    <Fact>
    Public Sub SqlFunctionsBackUpAndRestore()
        Dim BackupFile = Path.Combine(Fixture.DataFolder, "CommonTests.bak")
        ' The backup is written to a file in the fixture's data folder, and the restore below
        ' reads it back from there.
        Assert.True(SQLFunctions.BackupDatabase(BackupFile, Fixture.Server, ServerFixture.Login, ServerFixture.Password, "CommonTests"))
        Dim Info = SQLFunctions.InfoBackUpToRestore(BackupFile)
        ' The test expects the file list read from the backup to hold two rows.
        Assert.Equal(2, Info.Rows.Count)
        ' The target folder is passed with a trailing separator, and Info supplies the backup's
        ' file list for the restore.
        Assert.True(SQLFunctions.RestoreDatabase("CommonRestored", BackupFile, Fixture.DataFolder & Path.DirectorySeparatorChar, Info))
        ' The restored copy holds the same three Items rows as the source.
        Assert.Equal(CObj(3), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM Items", Fixture.ConnectionString("CommonRestored")))
        Assert.Throws(Of Exception)(Function() SQLFunctions.InfoBackUpToRestore(Path.Combine(Fixture.DataFolder, "none.bak")))
    End Sub

    <Fact>
    Public Sub FunctionsFillTablesWithProgress()
        Dim Value, Maximum As Integer
        ' Takes a column list, a table and a filter. For Kind = 1 the row count, Value and Maximum
        ' are all 2, and only the two named columns come back.
        Dim Table = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable(New List(Of String) From {"Name", "Kind"}, "Items", "Kind = 1", Cnn, Value, Maximum)
        Assert.Equal({2, 2, 2}, {Table.Rows.Count, Value, Maximum})
        Assert.Equal(2, Table.Columns.Count)
        ' Nothing for the column list and the filter selects all 4 columns and all 3 rows, and
        ' both counters come back as 3.
        Table = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable(Nothing, "Items", Nothing, Cnn, Value, Maximum)
        Assert.Equal({3, 3, 4}, {Value, Maximum, Table.Columns.Count})
        Assert.Equal(GetType(Integer), LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable("SELECT Id FROM Items", Cnn).Columns("Id").DataType)
        Assert.Throws(Of Exception)(Function() LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable("", Cnn))
        Dim Pool = Cnn & ";Max Pool Size=1;Connect Timeout=2"
        ' Unlike the SQLDisconectedSchema calls, this overload lets the SqlException through
        ' unwrapped. The next call on the one-connection pool must still open.
        Assert.Throws(Of SqlException)(Function() LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable("SELECT Id FROM NoSuchTable", Pool))
        Assert.Equal(1, LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable("SELECT 1 AS One", Pool, Value, Maximum).Rows.Count)
        Table = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.Functions.GetDataTable("SELECT Name FROM Items ORDER BY Name", Pool, Value, Maximum)
        ' The order is ink, pad, pen, so pad's NULL price does not remove it from a query that
        ' only selects Name.
        Assert.Equal({"ink", "pad", "pen"}, Table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
    End Sub
End Class
