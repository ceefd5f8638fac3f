' Creates SQL Server databases for a project, brings existing project databases up to date with
' embedded scripts, and maps rows of the Projects table into CLS_ProjectInfo objects. Creating a
' database takes three steps: run CREATE DATABASE over a server-level connection, poll the new
' database until it accepts a connection, then optionally run an initial script against it. The
' verification members come in pairs: the credential overload builds a connection string through
' SqlHelper and passes it to the connection-string overload, which does the work. The
' Projects-table members read and write through the corporate Minetra connection string held in
' GLOBAL.CONFIG_CORP.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.DataLayer
Imports LORVAVEX.PROCNASA.Components
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports System.Text
Imports System.Drawing
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET

Namespace CHK_NET.DataLayer
    ''' <summary>
    ''' Holds no fields, so every method depends only on its arguments and on the global
    ''' configuration it reads, and one instance can be shared between calls.
    ''' </summary>
    Public Class CLS_Project
        ''' <summary>
        ''' Returns True once the database exists, accepts connections and has run the optional
        ''' script. On any failure it shows a warning dialog and falls through to the default False,
        ''' so a caller learns of failure only from the return value.
        ''' </summary>
        Public Function CreateProjectDatabase(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String, ByVal InitialScript As String) As Boolean
            Dim ConnectionServer As New SqlClient.SqlConnection
            Dim ConnectionDatabase As New SqlClient.SqlConnection
            Dim ConnectionDatabaseTemp As New SqlClient.SqlConnection
            ' VB string comparison treats Nothing as equal to String.Empty, so both a null and an
            ' empty UserName choose the integrated-security branch.
            If UserName <> String.Empty Then
                ConnectionServer.ConnectionString = String.Format("Server=""{0}"";User Id=""{1}"";Password=""{2}""", Server, UserName, Password)
                ConnectionDatabase.ConnectionString = String.Format("Data Source=""{0}""; User Id=""{1}""; Password=""{2}""; Initial Catalog=""{3}"";", Server, UserName, Password, Database)

            Else
                ' The server-level connection names no catalog, so CREATE DATABASE runs in the
                ' login's default database, which must not be the one being created.
                ConnectionServer.ConnectionString = String.Format("Server=""{0}"";Integrated Security=SSPI;", Server)
                ConnectionDatabase.ConnectionString = String.Format("Database=""{0}"";Server=""{1}"";Integrated Security=SSPI;", Database, Server)
            End If

            Try

                Dim cmd As New SqlClient.SqlCommand
                cmd.Connection = ConnectionServer
                cmd.Connection.Open()
                ' Doubling closing brackets keeps the name inside one delimited identifier; for
                ' example, a]b becomes [a]]b].
                cmd.CommandText = String.Format("  Create database [{0}]  ", Replace(Database, "]", "]]"))
                cmd.ExecuteNonQuery()
                cmd.Connection.Close()

                ' The probe connection gets the same credentials and catalog as ConnectionDatabase
                ' but is a separate object, so failed opens in the polling loop leave the script
                ' connection untouched.
                If UserName <> String.Empty Then
                    ConnectionDatabaseTemp.ConnectionString = String.Format("Data Source=""{0}""; User Id=""{1}""; Password=""{2}""; Initial Catalog=""{3}"";", Server, UserName, Password, Database)
                Else
                    ConnectionDatabaseTemp.ConnectionString = String.Format("Database=""{0}"";Server=""{1}"";Integrated Security=SSPI;", Database, Server)
                End If
                Dim Open = False
                ' The stopwatch starts only after CREATE DATABASE returns, so the retry budget
                ' measures how long the new database takes to accept logins, not how long it took
                ' to create.
                Dim OpenTimer = Global.System.Diagnostics.Stopwatch.StartNew()
                ' The loop exits through Exit While, after the new database accepts a
                ' connection, or by rethrowing once failed opens have gone on longer than the
                ' probe connection's timeout; Open is never set to True.
                While Open = False
                    Try

                        ' Opening and closing at once is the whole probe; success only shows that
                        ' the catalog now accepts this login.
                        ConnectionDatabaseTemp.Open()
                        ConnectionDatabaseTemp.Close()
                        Exit While
                    Catch ex As Exception
                        ConnectionDatabaseTemp.Close()
                        ' Failed opens are retried at once, with no pause, until the elapsed
                        ' seconds reach ConnectionTimeout. With no Connect Timeout in the string
                        ' that is SqlConnection's default of 15, so opens keep failing for about
                        ' 15 seconds before the last error is rethrown to the outer handler.
                        If OpenTimer.Elapsed.TotalSeconds >= ConnectionDatabaseTemp.ConnectionTimeout Then Throw
                    Finally
                        If ConnectionDatabaseTemp.State = ConnectionState.Open Then
                            ConnectionDatabaseTemp.Close()
                        End If
                    End Try
                End While


                ConnectionDatabaseTemp.Close()

                ' A null or empty script skips this step, so the method can create an empty
                ' database and still return True.
                If Not String.IsNullOrEmpty(InitialScript) Then
                    ' The command object used for CREATE DATABASE is pointed at the
                    ' catalog-specific connection, so the script runs inside the new database
                    ' rather than in the server's default one.
                    cmd.Connection = ConnectionDatabase
                    cmd.Connection.Open()
                    cmd.CommandText = InitialScript
                    cmd.ExecuteNonQuery()
                    cmd.Connection.Close()
                End If

                Return True
            Catch ex As Exception
                ' A failure shows a modal Windows Forms dialog, so calling this from a thread
                ' without a UI blocks until someone closes it.
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Finally
                ' Closing here covers an exception thrown between Open and Close on either
                ' connection; the probe connection is closed inside its own loop instead.
                If ConnectionServer.State = ConnectionState.Open Then ConnectionServer.Close()
                If ConnectionDatabase.State = ConnectionState.Open Then ConnectionDatabase.Close()

            End Try

        End Function
        ''' <summary>
        ''' Does the same work as CreateProjectDatabase's integrated-security branch, but the
        ''' connection strings use Integrated Security=True instead of SSPI and no SQL login can be
        ''' passed.
        ''' </summary>
        Public Function CreateProjectDatabaseWithWindowsAuth(ByVal Server As String, ByVal Database As String, ByVal InitialScript As String) As Boolean
            Dim ConnectionServer As New SqlClient.SqlConnection
            Dim ConnectionDatabase As New SqlClient.SqlConnection
            Dim ConnectionDatabaseTemp As New SqlClient.SqlConnection

            ConnectionServer.ConnectionString = String.Format("Server=""{0}"";Integrated Security=True;", Server)
            ConnectionDatabase.ConnectionString = String.Format("Database=""{0}"";Server=""{1}"";Integrated Security=True;", Database, Server)
            Try

                Dim cmd As New SqlClient.SqlCommand
                cmd.Connection = ConnectionServer
                cmd.Connection.Open()
                cmd.CommandText = String.Format("  Create database [{0}]  ", Replace(Database, "]", "]]"))
                cmd.ExecuteNonQuery()
                cmd.Connection.Close()

                ' The probe string matches ConnectionDatabase's, so a catalog that accepts the
                ' probe also accepts the script connection.
                ConnectionDatabaseTemp.ConnectionString = String.Format("Database=""{0}"";Server=""{1}"";Integrated Security=True;", Database, Server)
                Dim Open = False
                Dim OpenTimer = Global.System.Diagnostics.Stopwatch.StartNew()
                While Open = False
                    Try

                        ConnectionDatabaseTemp.Open()
                        ConnectionDatabaseTemp.Close()
                        Exit While
                    Catch ex As Exception
                        ConnectionDatabaseTemp.Close()
                        If OpenTimer.Elapsed.TotalSeconds >= ConnectionDatabaseTemp.ConnectionTimeout Then Throw
                    Finally
                        If ConnectionDatabaseTemp.State = ConnectionState.Open Then
                            ConnectionDatabaseTemp.Close()
                        End If
                    End Try
                End While


                ConnectionDatabaseTemp.Close()

                If Not String.IsNullOrEmpty(InitialScript) Then
                    cmd.Connection = ConnectionDatabase
                    cmd.Connection.Open()
                    cmd.CommandText = InitialScript
                    cmd.ExecuteNonQuery()
                    cmd.Connection.Close()
                End If

                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Finally
                If ConnectionServer.State = ConnectionState.Open Then ConnectionServer.Close()
                If ConnectionDatabase.State = ConnectionState.Open Then ConnectionDatabase.Close()

            End Try

        End Function
        ''' <summary>
        ''' Wraps any failure in a new exception whose message starts with "Failed
        ''' EbookVerificationScript". The inner overload has already wrapped its own failures, so
        ''' one error can carry the prefix twice.
        ''' </summary>
        Public Function EbookVerificationScript(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As Boolean
            Try

                ' Credentials are passed in SqlHelper's order (server, user, password, database),
                ' which differs from this method's parameter order.
                Dim ConnectionString = SqlHelper.BuildSQLConnectionString(Server, UserName, Password, Database)
                EbookVerificationScript(ConnectionString)
                Return True
            Catch ex As Exception
                ' Only the message text is kept; the new exception carries neither the original
                ' type nor its stack trace.
                Dim eEbook = String.Format("Failed EbookVerificationScript {0}", ex.Message)
                Console.WriteLine(eEbook)
                Throw New Exception(eEbook)
            End Try
        End Function
        ''' <summary>
        ''' Runs six embedded resource scripts one after another against the same database. The
        ''' first script that fails stops the sequence and leaves the earlier ones applied, so the
        ''' scripts must be safe to run again on a partly updated database.
        ''' </summary>
        Public Function EbookVerificationScript(ByVal ConnectionString As String) As Boolean
            Try
                ' The order is kept as written, which lets a later script depend on objects that
                ' an earlier one creates or changes.
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateTransferenciaTable, ConnectionString, 999)
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateVerifyDB, ConnectionString, 999)
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateEbookTable, ConnectionString, 999)
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateEbookProcedure, ConnectionString, 999)
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateEbookUIConfigTable, ConnectionString, 999)
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.AddAttributesTable, ConnectionString, 999)

                Return True
            Catch ex As Exception
                Dim eEbook = String.Format("Failed EbookVerificationScript {0}", ex.Message)
                Console.WriteLine(eEbook)
                Throw New Exception(eEbook)
            End Try
        End Function
        ''' <summary>
        ''' Always returns True. A failure in the inner call comes back as an exception instead of a
        ''' False result.
        ''' </summary>
        Public Function FinaleBookVerificationStruct(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As Boolean
            Dim ConnectionString = SqlHelper.BuildSQLConnectionString(Server, UserName, Password, Database)
            Dim IsValidOperation = FinaleBookVerificationStruct(ConnectionString)
            Return True
        End Function

        ''' <summary>
        ''' Has no Try block, so any exception from the schema update reaches the caller unwrapped,
        ''' unlike the other verification methods.
        ''' </summary>
        Public Function FinaleBookVerificationStruct(ByVal Connectionstring As String) As Boolean
            'Structure 
            SQLDisconectedSchema.ExecuteNonQuery(CLS_ProceduresDbDAL.UpdateTableShema, Connectionstring)

            Return True
        End Function

        ''' <summary>
        ''' Adds the "Failed WelraviaVerificationScript" prefix to any failure from building the
        ''' connection string or from the inner overload.
        ''' </summary>
        Public Function WelraviaVerificationScript(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As Boolean
            Try
                Dim ConnectionString = SqlHelper.BuildSQLConnectionString(Server, UserName, Password, Database)
                WelraviaVerificationScript(ConnectionString)
                Return True
            Catch ex As Exception
                Dim eWelravia = String.Format("Failed WelraviaVerificationScript {0}", ex.Message)
                Console.WriteLine(eWelravia)
                Throw New Exception(eWelravia)

            End Try
        End Function
        ''' <summary>
        ''' After updating the schema, makes sure a default logo exists in three places: on disk, in
        ''' the Welravia configuration record, and, when a system connection is configured, as a
        ''' file attachment for the current program.
        ''' </summary>
        Public Function WelraviaVerificationScript(ByVal ConnectionString As String) As Boolean
            Try
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdateWelraviaForm, ConnectionString, 99)
                ' The existence check resolves DEFAULT_LOGO_FILE against the process's current
                ' directory, as the Combine on the next line does, so both refer to the same file
                ' unless the current directory changes between them.
                If Not IO.File.Exists(LORVAVEX.PROCNASA.GLOBAL.DEFAULT_LOGO_FILE) Then
                    Dim DocumentPath As String = IO.Path.Combine(Environment.CurrentDirectory, LORVAVEX.PROCNASA.GLOBAL.DEFAULT_LOGO_FILE)
                    ' The embedded logo is written out as JPEG bytes, which matches the image/jpeg
                    ' content type given to the attachment further down.
                    Dim myImage = CLS_Image.ConvertImageToByteArray(My.Resources.logoprinksmall, Imaging.ImageFormat.Jpeg)
                    CLS_FileAccess.WriteFile(DocumentPath, myImage)
                End If

                ' Checked again instead of using Else, because the write above may have just
                ' created the file; if the write failed quietly, the database steps are skipped.
                If IO.File.Exists(LORVAVEX.PROCNASA.GLOBAL.DEFAULT_LOGO_FILE) Then
                    Dim CLS_CONFIG99 = New Welravia.DataLayer.CLS_CONFIG99 With {
                .ConnectionString = ConnectionString
                    }
                    ' A logo already stored in the configuration is never overwritten; only a
                    ' missing or zero-length one is replaced.
                    Dim Logo = CLS_CONFIG99.GetLogoFileData
                    If (Logo Is Nothing OrElse Logo.Length <= 0) Then
                        Dim WelraviaConfig = CLS_CONFIG99.GetConfig(String.Empty)
                        ' An Id of zero or less is taken to mean no saved configuration row
                        ' exists, so nothing is updated and no row is created.
                        If WelraviaConfig IsNot Nothing AndAlso WelraviaConfig.Id > 0 Then
                            WelraviaConfig.LogoFileData = CLS_FileAccess.GetFileAsByteArray(LORVAVEX.PROCNASA.GLOBAL.DEFAULT_LOGO_FILE)
                            CLS_CONFIG99.Update(WelraviaConfig)
                        End If
                    End If

                    'SD-653 Procnasa session
                    If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                        ' This DataLayer object gets no connection string here, unlike
                        ' CLS_CONFIG99, so it depends on whatever connection it takes from the
                        ' global configuration.
                        Dim CLS_FileAttach = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_FileAttach
                        ' Looks up the attachment for the current program with section 1 and the
                        ' flag False. The insert below uses the same program and section, so
                        ' running the method again finds the row instead of inserting a duplicate.
                        Dim LogoFileAttach = CLS_FileAttach.GetFileAttach(LORVAVEX.PROCNASA.GLOBAL.CONFIG.IdProgram, 1, False)
                        If LogoFileAttach Is Nothing OrElse LogoFileAttach.Id <= 0 Then
                            ' A record returned with Id zero or less is filled in and inserted as
                            ' it is, so any fields not set below keep whatever values the lookup
                            ' returned.
                            If LogoFileAttach Is Nothing Then LogoFileAttach = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo
                            LogoFileAttach.AttachDate = Now
                            LogoFileAttach.ContentType = "image/jpeg"
                            LogoFileAttach.FileData = CLS_FileAccess.GetFileAsByteArray(LORVAVEX.PROCNASA.GLOBAL.DEFAULT_LOGO_FILE)
                            LogoFileAttach.FileName = "logoprinksmall.jpeg"
                            ' FileSize is taken from the bytes just read, so it matches FileData
                            ' even when the logo on disk differs from the embedded one.
                            LogoFileAttach.FileSize = LogoFileAttach.FileData.Length
                            LogoFileAttach.IdSec = 1
                            LogoFileAttach.ProgramSec = LORVAVEX.PROCNASA.GLOBAL.CONFIG.IdProgram
                            CLS_FileAttach.Insert(LogoFileAttach)
                        End If
                    End If

                End If

                Return True
            Catch ex As Exception
                Dim eWelravia = String.Format("Failed WelraviaVerificationScript {0}", ex.Message)
                Console.WriteLine(eWelravia)
                Throw New Exception(eWelravia)

            End Try
        End Function

        ''' <summary>
        ''' Adds the "Failed PassVerificationScript" prefix in the same way as the other credential
        ''' overloads.
        ''' </summary>
        Public Function PassVerificationScript(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As Boolean
            Try
                Dim ConnectionString = SqlHelper.BuildSQLConnectionString(Server, UserName, Password, Database)
                PassVerificationScript(ConnectionString)
                Return True
            Catch ex As Exception
                Dim eEbook = String.Format("Failed PassVerificationScript {0}", ex.Message)
                Console.WriteLine(eEbook)
                Throw New Exception(eEbook)
            End Try
        End Function
        Public Function PassVerificationScript(ByVal ConnectionString As String) As Boolean
            Try
                ' Unlike the Ebook and Welravia scripts, this call passes no third argument to
                ' ExecuteNonQuery.
                SQLDisconectedSchema.ExecuteNonQuery(My.Resources.UpdatePasswordTable, ConnectionString)

                Return True
            Catch ex As Exception
                Dim eEbook = String.Format("Failed PassVerificationScript {0}", ex.Message)
                Console.WriteLine(eEbook)
                Throw New Exception(eEbook)
            End Try
        End Function
        ''' <summary>
        ''' Copies a Projects row field by field with no decryption, so the connection fields come
        ''' out exactly as stored. The row must contain every listed column, including Serial,
        ''' IdObjeto, Version and Consecutivo.
        ''' </summary>
        Public Function GetEntityObject(row As DataRow) As CLS_ProjectInfo
            Dim oEntity = New CLS_ProjectInfo
            Try
                oEntity.Id = row("Id")
                oEntity.ConfigurationName = row("ConfigurationName")
                oEntity.ProjectKey = row("ProjectKey")
                oEntity.CreationDate = row("CreationDate")
                oEntity.EbookDatabase = row("EbookDatabase")
                oEntity.EbookPassword = row("EbookPassword")
                oEntity.EbookServer = row("EbookServer")
                oEntity.EbookUser = row("EbookUser")
                oEntity.PasswordDatabase = row("PasswordDatabase")
                oEntity.PasswordPassword = row("PasswordPassword")
                oEntity.PasswordServer = row("PasswordServer")
                oEntity.PasswordUser = row("PasswordUser")
                oEntity.WelraviaDatabase = row("WelraviaDatabase")
                oEntity.WelraviaPassword = row("WelraviaPassword")
                oEntity.WelraviaServer = row("WelraviaServer")
                oEntity.WelraviaUser = row("WelraviaUser")
                oEntity.RalriRabase = row("RalriRabase")
                oEntity.MinetraPassword = row("MinetraPassword")
                oEntity.MinetraServer = row("MinetraServer")
                oEntity.MinetraUser = row("MinetraUser")
                ' The column names and property names differ here: Serial fills LicenseSerial,
                ' IdObjeto fills LicenseObjectId and Version fills Exe_Version.
                oEntity.LicenseSerial = row("Serial")
                oEntity.LicenseObjectId = row("IdObjeto")
                oEntity.Exe_Version = row("Version")
                oEntity.Consecutivo = row("Consecutivo")

                Return oEntity
            Catch ex As Exception
                ' A missing column, or a value such as DBNull that cannot be assigned to its
                ' property, ends in this generic message, and the name of the failing column is
                ' lost.
                Throw New Exception("Error al obtener el objeto")
            End Try
        End Function
        ''' <summary>
        ''' Returns how many rows the update changed: 1 when a project with that Id exists, 0 when
        ''' none does.
        ''' </summary>
        Public Function UpdateVersion(ProjectId As Integer, Version As String) As Integer
            Try
                Dim stbQuery As StringBuilder = New StringBuilder("Update Projects ")
                ' Single quotes in the version are doubled so the value stays one string literal;
                ' for example, 1.0'b is stored through the literal '1.0''b'.
                stbQuery.AppendFormat("Set Version = '{0}' ", Replace(Version, "'", "''"))
                ' ProjectId is an Integer, so it is formatted into the SQL without quotes. The
                ' trailing SELECT @@ROWCOUNT runs in the same batch, which lets ExecuteScalar
                ' return the count from the UPDATE.
                stbQuery.AppendFormat("where Id = {0}; Select @@ROWCOUNT", ProjectId)
                Dim RowsUpdated = SqlHelper.ExecuteScalar(stbQuery.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                ' CInt fails if the scalar is Nothing, and that failure is reported with the same
                ' "could not update" message.
                Return CInt(RowsUpdated)
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudo actualizar la versión revise: {0}", ex.Message))
            End Try
        End Function
        'SD-1118: Obtiene listado de proyectos para una empresa
        Public Function GetProjects(SerialKey As String) As List(Of CLS_ProjectInfo)
            ' Returns an empty list, not Nothing, when no project has the given serial.
            Try
                Dim Obj As New List(Of CLS_ProjectInfo)

                Dim stbQuery As StringBuilder = New StringBuilder()
                ' The column name is fixed as Serial, and quotes in the key are doubled; for
                ' example, ab'c is matched as 'ab''c'.
                stbQuery.AppendFormat("Select * from Projects where {0} = '{1}'", "Serial", Replace(SerialKey, "'", "''"))
                Dim dt = SqlHelper.ExecuteDatatable(stbQuery.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        ' Each row goes through the decrypting mapper, so the returned projects
                        ' hold readable server, database, user and password values.
                        Obj.Add(GetEntityObjectDecrypt(row))
                    Next
                End If

                Return Obj
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener listado de Proyectos: {0}", ex.Message))
            End Try
        End Function

        'SD-1118: Obtiene las cadenas de conexión de un proyecto específico
        Public Function GetEntityObjectDecrypt(row As DataRow) As CLS_ProjectInfo
            ' Decrypts each connection field with CLS_AES while copying Id, name, key, date and
            ' the license columns as stored. A single field that fails to decrypt fails the whole
            ' row.
            Dim oEntity = New CLS_ProjectInfo
            Try
                oEntity.Id = row("Id")
                oEntity.ConfigurationName = row("ConfigurationName")
                oEntity.ProjectKey = row("ProjectKey")
                oEntity.CreationDate = row("CreationDate")
                ' The raw column value goes straight into Decrypt, so a DBNull in any connection
                ' column raises an error instead of giving an empty string.
                oEntity.EbookDatabase = Components.CLS_AES.Decrypt(row("EbookDatabase"))
                oEntity.EbookPassword = Components.CLS_AES.Decrypt(row("EbookPassword"))
                oEntity.EbookServer = Components.CLS_AES.Decrypt(row("EbookServer"))
                oEntity.EbookUser = Components.CLS_AES.Decrypt(row("EbookUser"))
                oEntity.PasswordDatabase = Components.CLS_AES.Decrypt(row("PasswordDatabase"))
                oEntity.PasswordPassword = Components.CLS_AES.Decrypt(row("PasswordPassword"))
                oEntity.PasswordServer = Components.CLS_AES.Decrypt(row("PasswordServer"))
                oEntity.PasswordUser = Components.CLS_AES.Decrypt(row("PasswordUser"))
                oEntity.WelraviaDatabase = Components.CLS_AES.Decrypt(row("WelraviaDatabase"))
                oEntity.WelraviaPassword = Components.CLS_AES.Decrypt(row("WelraviaPassword"))
                oEntity.WelraviaServer = Components.CLS_AES.Decrypt(row("WelraviaServer"))
                oEntity.WelraviaUser = Components.CLS_AES.Decrypt(row("WelraviaUser"))
                oEntity.RalriRabase = Components.CLS_AES.Decrypt(row("RalriRabase"))
                oEntity.MinetraPassword = Components.CLS_AES.Decrypt(row("MinetraPassword"))
                oEntity.MinetraServer = Components.CLS_AES.Decrypt(row("MinetraServer"))
                oEntity.MinetraUser = Components.CLS_AES.Decrypt(row("MinetraUser"))
                oEntity.LicenseSerial = row("Serial")
                oEntity.LicenseObjectId = row("IdObjeto")
                oEntity.Exe_Version = row("Version")
                oEntity.Consecutivo = row("Consecutivo")

                Return oEntity
            Catch ex As Exception
                ' A decryption failure and a missing column both surface as this same message.
                ' Because GetProjects wraps it again, one bad row fails the whole listing.
                Throw New Exception("Error al obtener el objeto")
            End Try
        End Function
    End Class
End Namespace
