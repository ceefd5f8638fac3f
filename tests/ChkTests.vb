''' <summary>Project databases brought up to date, and the corporate Projects table.</summary>
<Collection("server")>
Public Class ChkTests
    ''' <summary>
    ''' Supplied by the xUnit "server" collection, so every test here shares one server; the tests
    ''' call NewDatabase, Server and ConnectionString on it.
    ''' </summary>
    Private ReadOnly Fixture As ServerFixture
    ''' <summary>
    ''' Corporate connection string, read once per test instance; the test writes and re-reads the
    ''' Projects row through SqlHelper directly, next to the CLS_Project calls.
    ''' </summary>
    Private ReadOnly Minetra As String = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString

    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
    End Sub

    <Fact>
    Public Sub CorporateProjectsAreReadDecryptedAndVersioned()
        ' Quotes each value after encrypting it, so the INSERT stores ciphertext that GetProjects
        ' must decrypt. All sixteen server, database, user and password values in the array below
        ' go through it, in the same order as their columns.
        Dim Enc = Function(Text As String) "'" & Components.CLS_AES.Encrypt(Text) & "'"
        ' SCOPE_IDENTITY returns a decimal, hence CInt. The Id is compared with Read.Id further
        ' down, which shows GetProjects returns the identity column.
        Dim Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO Projects (ConfigurationName, ProjectKey, EbookServer, EbookDatabase, EbookUser, EbookPassword, PasswordServer, PasswordDatabase, PasswordUser, PasswordPassword, " &
                                              "WelraviaServer, WelraviaDatabase, WelraviaUser, WelraviaPassword, RalriRabase, MinetraServer, MinetraUser, MinetraPassword, Serial, IdObjeto, Version, Consecutivo) VALUES ('Main', 'P1', " &
                                              String.Join(", ", {"srv", "eBook", "sa", "pw1", "srv", "Pass", "sa", "pw2", "srv", "Welravia", "sa", "pw3", "Minetra", "srv", "sa", "pw4"}.Select(Enc)) &
                                              ", 'SER-1', 'OBJ', '1.0', 3); SELECT SCOPE_IDENTITY()", Minetra))
        Dim Project As New CLS_Project()
        ' Single throws on zero or several matches, so the inserted row must be the only project
        ' with serial SER-1.
        Dim Read = Project.GetProjects("SER-1").Single()
        ' Every value must come back decrypted. For example, PasswordPassword is "pw2", which sits
        ' eighth in the encrypted array.
        Assert.Equal({"Main", "eBook", "pw2", "Welravia", "Minetra", "SER-1", "1.0"}, {Read.ConfigurationName, Read.EbookDatabase, Read.PasswordPassword, Read.WelraviaDatabase, Read.RalriRabase, Read.LicenseSerial, Read.Exe_Version})
        Assert.Equal({Id, 3}, {Read.Id, Read.Consecutivo})
        ' A serial containing a quote must give an empty list, not a SQL syntax error.
        Assert.Empty(Project.GetProjects("o'ther"))
        ' A version containing a quote must be stored exactly as given, which the raw read below
        ' confirms.
        Project.UpdateVersion(Id, "2.0'b")
        Dim Row = SqlHelper.ExecuteDatatable("SELECT * FROM Projects WHERE Id = " & Id, Minetra).Rows(0)
        ' GetEntityObject maps the raw row without decrypting. EbookDatabase therefore still holds
        ' ciphertext, and it only equals a fresh Encrypt("eBook") because the same input encrypts
        ' to the same output.
        Dim Raw = Project.GetEntityObject(Row)
        Assert.Equal("2.0'b", Raw.Exe_Version)
        Assert.Equal(Components.CLS_AES.Encrypt("eBook"), Raw.EbookDatabase)
    End Sub

    <Fact>
    Public Sub OlderEbookAndPassDatabasesComeOutCurrent()
        Dim Project As New CLS_Project()
        Fixture.NewDatabase("OldChkEbook")
        Dim Old = Fixture.NewDatabase("OldChkEbookKeyless")
        SqlHelper.ExecuteNonQuery("CREATE TABLE ProceduresDb (CODE VARCHAR(50), NAME VARCHAR(128), DESCRIPTION VARCHAR(500), PROCEDURESQL VARCHAR(MAX), FG_INTERACTIVE_MODE INT, CONFIRMATIONMENSSAGE VARCHAR(500))", Old)
        For Each Database In {"OldChkEbook", "OldChkEbookKeyless"}
            Assert.True(Project.EbookVerificationScript(Fixture.Server, Database, ServerFixture.Login, ServerFixture.Password))
            Assert.True(Project.FinaleBookVerificationStruct(Fixture.Server, Database, ServerFixture.Login, ServerFixture.Password))
        Next
        SqlHelper.ExecuteNonQuery(ModGlobal.eBookCreateDatabaseScript, Fixture.NewDatabase("NewChkEbook"))
        Assert.Equal(Schema("NewChkEbook"), Schema("OldChkEbook"))
        Assert.Equal(Schema("NewChkEbook"), Schema("OldChkEbookKeyless"))
        Assert.True(Project.FinaleBookVerificationStruct(Fixture.ConnectionString("eBook")))
        Fixture.NewDatabase("OldChkPass")
        Assert.True(Project.PassVerificationScript(Fixture.Server, "OldChkPass", ServerFixture.Login, ServerFixture.Password))
        Assert.Equal(Schema("DORVOVIK"), Schema("OldChkPass"))
        Assert.Throws(Of Exception)(Function() Project.PassVerificationScript(Fixture.Server, "NoSuchDatabase", ServerFixture.Login, ServerFixture.Password))
    End Sub

    Private Function Schema(Database As String) As IEnumerable(Of String)
        Dim Sql = "SELECT t.name + '.' + c.name FROM sys.tables t JOIN sys.columns c ON c.object_id = t.object_id"
        Return SqlHelper.ExecuteDatatable(Sql, Fixture.ConnectionString(Database)).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).OrderBy(Function(c) c, StringComparer.Ordinal).ToList()
    End Function

    <Fact>
    Public Sub WelraviaUpgradeSavesTheDefaultLogoOnce()
        Dim Welravia = Fixture.NewDatabase("OldChkWelravia")
        Dim Project As New CLS_Project()
        Assert.True(Project.WelraviaVerificationScript(Fixture.Server, "OldChkWelravia", ServerFixture.Login, ServerFixture.Password))
        Assert.Equal(CObj(0), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM CONFIG99", Welravia))
        SqlHelper.ExecuteNonQuery("INSERT INTO CONFIG99 (ClientName, BackupFrecuency, OptionTypeId) VALUES ('Client', 1, 2)", Welravia)
        [GLOBAL].CONFIG.IdProgram = "WEL"
        Try
            Assert.True(Project.WelraviaVerificationScript(Welravia))
            Dim Logo = CType(SqlHelper.ExecuteScalar("SELECT LogoFileData FROM CONFIG99", Welravia), Byte())
            Assert.Equal(File.ReadAllBytes([GLOBAL].DEFAULT_LOGO_FILE), Logo)
            Assert.Equal({&HFF, &HD8}, Logo.Take(2).Select(Function(b) CInt(b)))
            Dim Attached = New CLS_FileAttach().GetFileAttach("WEL", 1, True)
            Assert.Equal({"logoprinksmall.jpeg", "image/jpeg"}, {Attached.FileName, Attached.ContentType})
            Assert.Equal(Logo, Attached.FileData)
            Assert.True(Project.WelraviaVerificationScript(Welravia))
            Assert.Equal(CObj(1), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM FileAttach WHERE ProgramSec = 'WEL'", [GLOBAL].CONFIG.SystemConnectionString))
        Finally
            [GLOBAL].CONFIG.IdProgram = Nothing
        End Try
    End Sub
End Class
