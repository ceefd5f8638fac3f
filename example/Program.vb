''' <summary>
''' The start of the library: points GLOBAL.CONFIG at the server named in App.config, makes the databases
''' with the library's own scripts where they are missing, and saves and reads back a semaphore configuration.
''' </summary>
Module Program
    ''' <summary>
    ''' Order matters here: CONFIG gets the credentials first, and missing databases are created
    ''' through master. Only then are the four connection strings set and the semaphore DAL used
    ''' against them.
    ''' </summary>
    Sub Main()
        Dim Settings = ConfigurationManager.AppSettings
        ' AppSettings yields Nothing for a key that App.config lacks, and that Nothing flows into
        ' CONFIG and into every connection string built below.
        Dim Server As String = Settings("Server"), Login As String = Settings("Login"), Password As String = Settings("Password")
        With [GLOBAL].CONFIG
            .Server = Server
            .Username = Login
            .Password = Password
        End With
        Console.WriteLine(SQLFunctions.GetSQLServerName(Server, Login, Password, "master"))

        Dim Project As New CLS_Project()
        ' Each pair is a database name and its creation script. The name serves the existence
        ' check, the creation call and the connection strings set after the loop.
        For Each Script As String() In New String()() {New String() {"eBook", ModGlobal.eBookCreateDatabaseScript}, New String() {"DORVOVIK", ModGlobal.PassCreateDatabaseScript},
                                                       New String() {"Welravia", ModGlobal.WelraviaCreateDatabaseScript}, New String() {"Minetra", ModGlobal.MinetraCreateDatabaseScript}}
            Dim Exists As New SqlClient.SqlCommand("SELECT DB_ID(@Name)")
            Exists.Parameters.AddWithValue("@Name", Script(0))
            ' DB_ID gives NULL for a name with no database, which comes back here as DBNull. A
            ' database that already exists is skipped, so running again leaves it alone.
            If IsDBNull(SqlHelper.ExecuteScalar(Exists, SqlHelper.BuildSQLConnectionString(Server, Login, Password, "master"))) Then
                Console.WriteLine("Creating database {0}: {1}", Script(0), Project.CreateProjectDatabase(Server, Script(0), Login, Password, Script(1)))
            End If
        Next
        With [GLOBAL].CONFIG
            .SystemConnectionString = SqlHelper.BuildSQLConnectionString(Server, Login, Password, "eBook")
            .PassConnectionString = SqlHelper.BuildSQLConnectionString(Server, Login, Password, "DORVOVIK")
            .DbPass = "DORVOVIK"
            .WelraviaConnectionString = SqlHelper.BuildSQLConnectionString(Server, Login, Password, "Welravia")
        End With
        [GLOBAL].CONFIG_CORP.DbMinetraConnectionString = SqlHelper.BuildSQLConnectionString(Server, Login, Password, "Minetra")

        Dim Semaphores As New CLS_SemaphoreConfigDAL()
        ' Now.Ticks changes from run to run, so each run inserts a new Code. The Id that Insert
        ' returns is the key GetEntityObject reads back.
        Dim Id = Semaphores.Insert(New CLS_SemaphoreConfigInfo With {.Code = "S" & Now.Ticks, .Name = "Late orders", .Description = "Orders past their due date", .ScheduleId = 1})
        Dim Saved = Semaphores.GetEntityObject(Id)
        Console.WriteLine("Semaphore configuration {0}: {1} ({2}), {3}", Saved.Id, Saved.Name, Saved.Code, Saved.Description)
    End Sub
End Module
