''' <summary>CHK-4 … CHK-6: project databases brought up to date, and the corporate Projects table.</summary>
<Collection("server")>
Public Class ChkTests
    Private ReadOnly Fixture As ServerFixture
    Private ReadOnly Minetra As String = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString

    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
    End Sub

    <Fact>
    Public Sub CorporateProjectsAreReadDecryptedAndVersioned()
        Dim Enc = Function(Text As String) "'" & Components.CLS_AES.Encrypt(Text) & "'"
        Dim Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO Projects (ConfigurationName, ProjectKey, EbookServer, EbookDatabase, EbookUser, EbookPassword, PasswordServer, PasswordDatabase, PasswordUser, PasswordPassword, " &
                                              "WelraviaServer, WelraviaDatabase, WelraviaUser, WelraviaPassword, RalriRabase, MinetraServer, MinetraUser, MinetraPassword, Serial, IdObjeto, Version, Consecutivo) VALUES ('Main', 'P1', " &
                                              String.Join(", ", {"srv", "eBook", "sa", "pw1", "srv", "Pass", "sa", "pw2", "srv", "Welravia", "sa", "pw3", "Minetra", "srv", "sa", "pw4"}.Select(Enc)) &
                                              ", 'SER-1', 'OBJ', '1.0', 3); SELECT SCOPE_IDENTITY()", Minetra))
        Dim Project As New CLS_Project()
        Dim Read = Project.GetProjects("SER-1").Single()
        Assert.Equal({"Main", "eBook", "pw2", "Welravia", "Minetra", "SER-1", "1.0"}, {Read.ConfigurationName, Read.EbookDatabase, Read.PasswordPassword, Read.WelraviaDatabase, Read.RalriRabase, Read.LicenseSerial, Read.Exe_Version})
        Assert.Equal({Id, 3}, {Read.Id, Read.Consecutivo})
        Assert.Empty(Project.GetProjects("o'ther"))
        Project.UpdateVersion(Id, "2.0'b")
        Dim Row = SqlHelper.ExecuteDatatable("SELECT * FROM Projects WHERE Id = " & Id, Minetra).Rows(0)
        Dim Raw = Project.GetEntityObject(Row)
        Assert.Equal("2.0'b", Raw.Exe_Version)
        Assert.Equal(Components.CLS_AES.Encrypt("eBook"), Raw.EbookDatabase)
    End Sub
End Class
