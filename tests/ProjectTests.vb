''' <summary>A project database made and upgraded with the library's own scripts.</summary>
<Collection("server")>
Public Class ProjectTests
    ''' <summary>
    ''' Shared fixture of the "server" collection. It supplies the server name, login, connection
    ''' strings and fresh databases used below.
    ''' </summary>
    Private ReadOnly Fixture As ServerFixture

    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
    End Sub

    <Fact>
    Public Sub CreateProjectDatabaseRunsItsScript()
        ' The database name holds a space and a closing bracket, so this checks that creation and
        ' the later connection both cope with such a name.
        Assert.True(New CLS_Project().CreateProjectDatabase(Fixture.Server, "Project A]1", ServerFixture.Login, ServerFixture.Password, "CREATE TABLE Notes (Id INT IDENTITY(1,1), Text NVARCHAR(20))"))
        Dim Cnn = Fixture.ConnectionString("Project A]1")
        Assert.True(SQLDisconectedSchema.TableExists("Notes", Cnn))
        ' A Nothing script still returns True and leaves a database with no user tables.
        Assert.True(New CLS_Project().CreateProjectDatabase(Fixture.Server, "ProjectEmpty", ServerFixture.Login, ServerFixture.Password, Nothing))
        Assert.Equal(CObj(0), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.tables", Fixture.ConnectionString("ProjectEmpty")))
    End Sub

    <Fact>
    Public Sub UpgradeScriptsBringOldDatabasesToTheSchemaAndRunAgainHarmlessly()
        For Each Pair As String() In New String()() {New String() {"eBook", ModGlobal.eBookUpgradeScript}, New String() {"DORVOVIK", ModGlobal.PassUpgradeScript},
                                      New String() {"Welravia", ModGlobal.WelraviaUpgradeScript}, New String() {"Minetra", ModGlobal.MinetraUpgradeScript}}
            Dim Current = Fixture.ConnectionString(Pair(0))
            ' Each upgrade script runs twice on a new empty database: the first run must build the
            ' whole schema, and the second must change nothing. It also runs on the existing
            ' database, whose table.column list must then equal the rebuilt one.
            Dim Old = Fixture.NewDatabase("Old" & Pair(0))
            SQLDisconectedSchema.ExecuteNonQuery(Pair(1), Old)
            SQLDisconectedSchema.ExecuteNonQuery(Pair(1), Old)
            SQLDisconectedSchema.ExecuteNonQuery(Pair(1), Current)
            Dim Schema = "SELECT t.name + '.' + c.name FROM sys.tables t JOIN sys.columns c ON c.object_id = t.object_id ORDER BY 1"
            Assert.Equal(Names(Schema, Current), Names(Schema, Old))
        Next
        Assert.True(SQLDisconectedSchema.TableExists("CONF_CTL_BLOQUE", Fixture.ConnectionString("OldeBook")))
        ' These create scripts pass when they run without error on the upgraded eBook database.
        For Each Script In {ModGlobal.SPUpdateRelationalCreateScript, ModGlobal.SPSaveRelationalCreateScript, ModGlobal.SplitFunctionCreateScript}
            SQLDisconectedSchema.ExecuteNonQuery(Script, Fixture.ConnectionString("eBook"))
        Next
    End Sub

    ''' <summary>
    ''' Returns the first column of every row as text, in the order the query sets.
    ''' </summary>
    Private Shared Function Names(Sql As String, Cnn As String) As List(Of String)
        Return SQLDisconectedSchema.ExecuteDatatable(Sql, Cnn).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList()
    End Function
End Class
