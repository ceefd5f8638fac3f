''' <summary>
''' Starts the SQL Server stand-in inside the test process, on a free loopback port with a fresh data
''' folder, makes the four databases with the library's own scripts, as the maker's programs do (the Pass
''' database under the name DORVOVIK, which CLS_RelGroupUser names), and points GLOBAL.CONFIG at them.
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    Public Const Login As String = "sa"
    Public Const Password As String = "StandIn#2026"
    Public ReadOnly Host As SqlServerStandIn.SqlServerHost
    Public ReadOnly Server As String
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(DataFolder)
        Host = New SqlServerStandIn.SqlServerHost(0, DataFolder, Login, Password)
        Host.Start()
        Server = "127.0.0.1," & Host.Port
        With [GLOBAL].CONFIG
            .Server = Server
            .Username = Login
            .Password = Password
        End With
        Dim Project As New CLS_Project()
        For Each Script As String() In New String()() {New String() {"eBook", ModGlobal.eBookCreateDatabaseScript}, New String() {"DORVOVIK", ModGlobal.PassCreateDatabaseScript},
                                        New String() {"Welravia", ModGlobal.WelraviaCreateDatabaseScript}, New String() {"Minetra", ModGlobal.MinetraCreateDatabaseScript}}
            If Not Project.CreateProjectDatabase(Server, Script(0), Login, Password, Script(1)) Then Throw New Exception("Could not make " & Script(0))
        Next
        With [GLOBAL].CONFIG
            .SystemConnectionString = ConnectionString("eBook")
            .PassConnectionString = ConnectionString("DORVOVIK")
            .DbPass = "DORVOVIK"
            .WelraviaConnectionString = ConnectionString("Welravia")
        End With
        [GLOBAL].CONFIG_CORP.DbMinetraConnectionString = ConnectionString("Minetra")
    End Sub

    Public Function ConnectionString(Database As String) As String
        Return SqlHelper.BuildSQLConnectionString(Server, Login, Password, Database)
    End Function

    ''' <summary>Makes an empty database for one test class.</summary>
    Public Function NewDatabase(Name As String) As String
        SqlHelper.ExecuteNonQuery(String.Format("CREATE DATABASE [{0}]", Name), ConnectionString("master"))
        Return ConnectionString(Name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Stop()
    End Sub
End Class

<CollectionDefinition("server")>
Public Class ServerCollection
    Implements ICollectionFixture(Of ServerFixture)
End Class
