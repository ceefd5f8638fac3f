' Reads and writes Welravia configuration records through SqlHelper and ADO.NET SqlClient, turning
' table rows into CLS_WelraviaConfigurationInfo objects. Each public reader runs a query, keeps
' only the first row it gets back and passes that row to a mapper, either GetConfig(Row) or
' GetConfigDbMinetra(Row). Insert and Update bind every field as a command parameter, and they
' join a shared connection and transaction from SqlHelper when one exists for the connection
' string. The only state kept between calls is ConnectionString, which the constructor fills from
' CONFIG; every method uses it except GetConfigDbMinetra, which reads CONFIG_CORP instead. Option
' Strict Off lets the mappers compare Object cells with True and assign IIf's Object result to
' typed properties without explicit casts.
Option Strict Off
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace Welravia.DataLayer

    Partial Public Class CLS_CONFIG99

        ''' <summary>
        ''' Copies the Welravia connection string from the global CONFIG when it exists. If CONFIG
        ''' is Nothing, ConnectionString stays Nothing, and a caller has to set the property before
        ''' any method that depends on it will work.
        ''' </summary>
        Sub New()
            If (CONFIG IsNot Nothing) Then
                Me.ConnectionString = CONFIG.WelraviaConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Connection string for every query and command in this class except those in
        ''' GetConfigDbMinetra. It is public, so a caller can point one instance at another database
        ''' after construction.
        ''' </summary>
        Public Property ConnectionString As String



        ''' <summary>
        ''' Returns the configuration from the first row the general query gives back, whatever user
        ''' owns that row. If the table is empty or SqlHelper returns no table, it returns Nothing
        ''' rather than throwing. GetConfig(UserName) also uses it as the fallback.
        ''' </summary>
        Public Function GetConfig() As CLS_WelraviaConfigurationInfo
            Dim Result As CLS_WelraviaConfigurationInfo = Nothing
            Dim strQuery As String = ""
            Try
                strQuery = String.Format(SqlGetConfig, TableName)
                Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(strQuery, ConnectionString)
                If (dtResult IsNot Nothing) Then
                    If (dtResult.Rows.Count > 0) Then
                        ' Any rows after the first are ignored, so with several configuration rows
                        ' the result depends on the order the query returns them in.
                        Result = GetConfig(dtResult.Rows(0))
                    End If
                End If

            Catch ex As Exception
                ' The failure is written to the console and then thrown again to the caller. The
                ' exception is not swallowed, and Result is never returned on this path.
                Console.WriteLine("Ocurrio un error al obtener la configuracion de usuario: " & ex.Message)
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Same shape as GetConfig(), except that it queries the database named by
        ''' CONFIG_CORP.DbMinetraConnectionString, not this instance's ConnectionString, and maps
        ''' the row with GetConfigDbMinetra. That mapper fills only the mail and proxy fields and
        ''' decrypts the passwords.
        ''' </summary>
        Public Function GetConfigDbMinetra() As CLS_WelraviaConfigurationInfo
            Dim Result As CLS_WelraviaConfigurationInfo = Nothing
            Dim strQuery As String = ""
            Try
                ' A missing CONFIG_CORP, or a blank Minetra connection string, goes to the Else
                ' branch and throws. Execution never reaches SqlHelper with an empty connection
                ' string.
                If (CONFIG_CORP IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CONFIG_CORP.DbMinetraConnectionString)) Then
                    strQuery = String.Format(SqlGetConfig, TableName)
                    Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(strQuery, CONFIG_CORP.DbMinetraConnectionString)
                    If (dtResult IsNot Nothing) Then
                        If (dtResult.Rows.Count > 0) Then
                            Result = GetConfigDbMinetra(dtResult.Rows(0))
                        End If
                    End If
                Else
                    ' This exception is caught by the method's own Catch below, written to the
                    ' console with a prefix, and then thrown again unchanged.
                    Throw (New Exception("No se ha establecido la cadena de conexion a la BD Minetra"))
                End If
            Catch ex As Exception
                Console.WriteLine("Ocurrio un error al obtener la configuracion de usuario de la BD Minetra: " & ex.Message)
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Looks up the configuration row for one user, and falls back to the general configuration
        ''' when it can't find one. For example, UserName "ana" with no matching row returns the
        ''' same object as GetConfig(). A null or empty UserName skips the user query completely.
        ''' </summary>
        Public Function GetConfig(ByVal UserName As String) As CLS_WelraviaConfigurationInfo
            Dim Result As CLS_WelraviaConfigurationInfo = Nothing
            Dim strQuery As String = ""
            Try
                If (Not String.IsNullOrEmpty(UserName)) Then
                    ' Each single quote in the user name is doubled before the name is formatted
                    ' into the query text, so O'Neil becomes O''Neil. The table and column names
                    ' fill the first two placeholders of SqlGetConfigUser.
                    strQuery = String.Format(SqlGetConfigUser, TableName, UserNameColumn, UserName.Replace("'", "''"))
                    Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(strQuery, ConnectionString)
                    If (dtResult IsNot Nothing) Then
                        If (dtResult.Rows.Count > 0) Then
                            ' A match is mapped from its first row only. Two rows for the same
                            ' user name would give whichever row comes first.
                            Result = GetConfig(dtResult.Rows(0))
                        Else
                            ' No row for this user: the general first-row configuration is
                            ' returned instead of Nothing.
                            Result = GetConfig()
                        End If
                    End If
                Else
                    ' If SqlHelper returns no table at all, Result stays Nothing and there is no
                    ' fallback. The fallback here covers only the empty-name case.
                    Result = GetConfig()
                End If
            Catch ex As Exception
                Console.WriteLine("Ocurrio un error al obtener la configuracion de usuario: " & ex.Message)
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Maps one configuration row onto a new CLS_WelraviaConfigurationInfo with every field
        ''' this class stores. Text cells are read with ToString.Trim, so a DBNull cell becomes an
        ''' empty string rather than Nothing. Columns that some tables may lack are checked with
        ''' Columns.Contains before they are read, so those rows still map.
        ''' </summary>
        Public Function GetConfig(ByVal Row As DataRow) As CLS_WelraviaConfigurationInfo
            Dim Result As CLS_WelraviaConfigurationInfo = Nothing
            Try
                If (Row IsNot Nothing) Then
                    Result = New CLS_WelraviaConfigurationInfo
                    With Result
                        ' Id is set only when the key cell holds a value. A null key leaves Id at
                        ' the default value of CLS_WelraviaConfigurationInfo.
                        If (Not IsDBNull(Row(PrimaryKeyColumnName))) Then .Id = CInt(Row(PrimaryKeyColumnName))
                        .ClientName = Row(ClientNameColumn).ToString.Trim
                        .ClientAddress = Row(ClientAddressColumn).ToString.Trim
                        .RazonSocial = Row(RazonSocialColumn).ToString.Trim
                        ' ImageName and LogoFileName are assigned only when the cell is non-blank.
                        ' A blank or null cell leaves the default value of the property in place,
                        ' not an empty string.
                        If (Row(ImageNameColumn).ToString.Trim <> String.Empty) Then
                            .ImageName = Row(ImageNameColumn).ToString.Trim
                        End If
                        .SmtpServer = Row(SmtpServerColumn).ToString.Trim
                        ' A null port reads as 0. IIf evaluates both arguments, but only the
                        ' chosen one is assigned here.
                        .SmtpPort = IIf(Not IsDBNull(Row(SmtpPortColumn)), Row(SmtpPortColumn), 0)
                        .SmtpLogin = Row(SmtpLoginColumn).ToString.Trim
                        ' SMTP and proxy passwords are taken here as stored; GetConfigDbMinetra
                        ' decrypts them instead.
                        .SmtpPass = Row(SmtpPassColumn).ToString.Trim
                        ' True only when the stored bit is set; null reads as False.
                        ' IsProxy, IsTraining and SendStatistics follow the same rule.
                        .SmtpSSL = (Not IsDBNull(Row(SmtpSSLColumn)) AndAlso (Row(SmtpSSLColumn) = True))
                        ' After this point the passwords hold whatever the table stores. No
                        ' decryption happens in this mapper except for ApiKey.
                        .AdministratorEmail = Row(AdministratorEmailColumn).ToString.Trim
                        ' This flag is checked against the integer 1, unlike the Boolean flags
                        ' that are compared with True. Insert and Update write it back as 1 or 0
                        ' to match.
                        .BackupNotification = (Not IsDBNull(Row(BackupNotificationColumn)) AndAlso (Row(BackupNotificationColumn) = 1))
                        .BackupNotificationDays = IIf(Not IsDBNull(Row(BackupNotificationDaysColumn)), Row(BackupNotificationDaysColumn), 0)
                        .BackupDirectory = Row(BackupDirectoryColumn).ToString.Trim
                        ' CInt of the trimmed text means a null cell, which gives "", or any
                        ' non-numeric text throws. The Catch below then rethrows, and the whole
                        ' row fails to map. OptionTypeId follows the same rule.
                        .BackupFrecuency = CInt(Row(BackupFrecuencyColumn).ToString.Trim)
                        If (Row(LogoFileNameColumn).ToString.Trim <> String.Empty) Then
                            .LogoFileName = Row(LogoFileNameColumn).ToString.Trim
                        End If
                        .IsProxy = (Not IsDBNull(Row(IsProxyColumn)) AndAlso (Row(IsProxyColumn) = True))
                        .ProxyServer = Row(ProxyServerColumn).ToString.Trim
                        ' The proxy port defaults to 80 when the cell is null. The SMTP port
                        ' defaults to 0 instead.
                        .ProxyPort = IIf(Not IsDBNull(Row(ProxyPortColumn)), Row(ProxyPortColumn), 80)
                        .ProxyDomain = Row(ProxyDomainColumn).ToString.Trim
                        .ProxyLogin = Row(ProxyLoginColumn).ToString.Trim
                        .ProxyPass = Row(ProxyPassColumn).ToString.Trim
                        .OptionTypeId = CInt(Row(OptionTypeIdColumn).ToString.Trim)
                        ' CultureFormat is read only if the column exists. A null value still
                        ' becomes "" through ToString.
                        If (Row.Table.Columns.Contains(CultureFormatColumn)) Then
                            .CultureFormat = Row(CultureFormatColumn).ToString.Trim
                        End If
                        If (Row.Table.Columns.Contains(ThemeColumn) AndAlso Not IsDBNull(Row(ThemeColumn))) Then
                            .Theme = Row(ThemeColumn).ToString.Trim
                        End If

                        ' This runs after the optional read, so an absent column, a null value or
                        ' a blank value all leave Theme as "default". Update and Insert apply the
                        ' same default when they write.
                        If (String.IsNullOrWhiteSpace(.Theme)) Then
                            .Theme = "default"
                        End If

                        .IsTraining = (Not IsDBNull(Row(IsTrainingColumn)) AndAlso (Row(IsTrainingColumn) = True))
                        ' LastProductionProjectId keeps its default when the cell is null, so a
                        ' caller can't tell "null" apart from the default value.
                        If (Not IsDBNull(Row(LastProductionProjectIdColumn))) Then
                            .LastProductionProjectId = CInt(Row(LastProductionProjectIdColumn))
                        End If

                        .UserName = Row(UserNameColumn).ToString.Trim
                        ' The two Bitacora fields are optional in the same way. When the column is
                        ' missing or null, each keeps its default. Insert and Update write these
                        ' fields only when they are 0 or more.
                        If (Row.Table.Columns.Contains(BitacoraDaysColumn) AndAlso Not IsDBNull(Row(BitacoraDaysColumn))) Then .BitacoraDays = CInt(Row(BitacoraDaysColumn))
                        If (Row.Table.Columns.Contains(BitacoraStorageColumn) AndAlso Not IsDBNull(Row(BitacoraStorageColumn))) Then .BitacoraStorage = CInt(Row(BitacoraStorageColumn))

                        ' When the SendStatistics column exists but is null, the flag is set to
                        ' False. When the column is absent, the flag is not touched.
                        If (Row.Table.Columns.Contains(SendStatisticsColumn)) Then
                            .SendStatistics = (Not IsDBNull(Row(SendStatisticsColumn)) AndAlso (Row(SendStatisticsColumn) = True))
                        End If
                        If (Row.Table.Columns.Contains(SendingMethodColumn) AndAlso Not IsDBNull(Row(SendingMethodColumn))) Then
                            ' The cell is assigned as an Object and is converted to the type of
                            ' the property under Option Strict Off. Sender below works the same
                            ' way.
                            .SendingMethod = Row(SendingMethodColumn)
                        End If
                        If (Row.Table.Columns.Contains(ApiKeyColumn) AndAlso Not IsDBNull(Row(ApiKeyColumn))) Then
                            ' ApiKey is the one field stored encrypted that this mapper decrypts.
                            ' A whitespace-only value becomes an empty string, and any other value
                            ' is trimmed and passed to AES256_Decrypt. Insert and Update write it
                            ' back through AES256_Encrypt, so the round trip stays symmetric.
                            .ApiKey = If(Not String.IsNullOrWhiteSpace(Row(ApiKeyColumn)), CLS_Encryption.AES256_Decrypt(Row(ApiKeyColumn).ToString.Trim), String.Empty)
                        End If
                        If (Row.Table.Columns.Contains(SenderColumn) AndAlso Not IsDBNull(Row(SenderColumn))) Then
                            .Sender = Row(SenderColumn)
                        End If

                    End With

                Else
                    ' A null row reaches the Catch below like any other failure. The caller sees
                    ' the prefixed message, not this one alone.
                    Throw (New Exception("No se ha proporcionado fila"))
                End If
            Catch ex As Exception
                ' The new exception carries only the message text. The original exception type and
                ' its stack are not kept as InnerException, unlike in Insert and Update.
                Dim Message As String = $"Ocurrio un error al obtener la configuracion de usuario: {ex.Message}"
                Console.WriteLine(Message)
                Throw (New Exception(Message))
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Maps only the Id, SMTP, administrator email and proxy fields of a row from the Minetra
        ''' database. Branding, backup, theme and other fields keep the defaults of
        ''' CLS_WelraviaConfigurationInfo.
        ''' </summary>
        Public Function GetConfigDbMinetra(ByVal Row As DataRow) As CLS_WelraviaConfigurationInfo
            Dim Result As CLS_WelraviaConfigurationInfo = Nothing
            Try
                If (Row IsNot Nothing) Then
                    Result = New CLS_WelraviaConfigurationInfo
                    With Result
                        If (Not IsDBNull(Row(PrimaryKeyColumnName))) Then .Id = CInt(Row(PrimaryKeyColumnName))
                        .SmtpServer = Row(SmtpServerColumn).ToString.Trim
                        .SmtpPort = IIf(Not IsDBNull(Row(SmtpPortColumn)), Row(SmtpPortColumn), 0)
                        .SmtpLogin = Row(SmtpLoginColumn).ToString.Trim
                        ' The password is decrypted only when the cell has non-blank text. A null
                        ' or blank cell leaves SmtpPass at its default rather than passing "" to
                        ' AES256_Decrypt. ProxyPass below follows the same rule.
                        If (Not String.IsNullOrWhiteSpace(Row(SmtpPassColumn).ToString)) Then
                            .SmtpPass = CLS_Encryption.AES256_Decrypt(Row(SmtpPassColumn).ToString.Trim)
                        End If
                        .SmtpSSL = (Not IsDBNull(Row(SmtpSSLColumn)) AndAlso (Row(SmtpSSLColumn) = True))

                        .AdministratorEmail = Row(AdministratorEmailColumn).ToString.Trim

                        ' The proxy flag follows the same null-as-False rule as SmtpSSL, and a
                        ' null proxy port defaults to 80, the same as in GetConfig(Row).
                        .IsProxy = (Not IsDBNull(Row(IsProxyColumn)) AndAlso (Row(IsProxyColumn) = True))
                        .ProxyServer = Row(ProxyServerColumn).ToString.Trim
                        .ProxyPort = IIf(Not IsDBNull(Row(ProxyPortColumn)), Row(ProxyPortColumn), 80)
                        .ProxyDomain = Row(ProxyDomainColumn).ToString.Trim
                        .ProxyLogin = Row(ProxyLoginColumn).ToString.Trim
                        If (Not String.IsNullOrWhiteSpace(Row(ProxyPassColumn).ToString)) Then
                            .ProxyPass = CLS_Encryption.AES256_Decrypt(Row(ProxyPassColumn).ToString.Trim)
                        End If

                    End With
                Else
                    Throw (New Exception("No se ha proporcionado fila"))
                End If
            Catch ex As Exception
                ' The failure is written to the console and rethrown with only the message. The
                ' original exception is not attached.
                Dim Message As String = $"Ocurrio un error al obtener la configuracion de usuario de la BD Minetra: {ex.Message}"
                Console.WriteLine(Message)
                Throw (New Exception(Message))
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Adds one configuration row and returns the row count from ExecuteNonQuery, not a new Id.
        ''' Image, LogoFileData and the two Bitacora fields are added to the statement only when
        ''' they have a value. A null image or a negative Bitacora value leaves that column out, so
        ''' the database decides what is stored there.
        ''' </summary>
        Public Function Insert(ByVal ConfigurationInfo As CLS_WelraviaConfigurationInfo) As Integer
            Dim Result As Integer

            Dim transaction As Tuple(Of SqlClient.SqlConnection, SqlClient.SqlTransaction) = Nothing

            Dim Connection As SqlClient.SqlConnection = Nothing
            Dim sqlComm As SqlClient.SqlCommand = Nothing
            ' Records whether the connection belongs to a transaction SqlHelper is tracking. If it
            ' does, Finally must leave both the command and the connection alone, so the owner of
            ' the transaction can commit it and close it.
            Dim withintransaction As Boolean = False
            Try

                If (SqlHelper.CHKConnections IsNot Nothing) Then
                    ' SqlHelper is asked for a connection and transaction pair tied to this
                    ' connection string. A Nothing result means no transaction is running for this
                    ' database, so the method opens its own connection below.
                    transaction = SqlHelper.GetCHKConnections(Me.ConnectionString)
                    If (transaction IsNot Nothing) Then
                        Connection = transaction.Item1
                        withintransaction = True
                    End If
                End If
                If (Connection Is Nothing) Then
                    Connection = New SqlClient.SqlConnection(Me.ConnectionString)
                    Connection.Open()
                End If
                sqlComm = New SqlClient.SqlCommand()
                With sqlComm
                    .Connection = Connection
                    If (transaction IsNot Nothing) Then
                        ' The command has to be enlisted in the shared transaction. A command on a
                        ' connection that has an open transaction but no Transaction set fails
                        ' when it runs.
                        .Transaction = transaction.Item2
                    End If
                    .CommandType = CommandType.Text

                    ' SqlInsert takes eight placeholders. {0} to {3} are optional column names and
                    ' {4} to {7} are the matching @ value names. Each fragment brings its own
                    ' trailing comma, so a left-out field leaves no extra separator. For example,
                    ' with Image Nothing, LogoFileData set, BitacoraDays 7 and BitacoraStorage -1,
                    ' {0} and {3} are empty and {4} and {7} are empty.
                    .CommandText = String.Format(SqlInsert,
                                                 If((ConfigurationInfo.Image IsNot Nothing), ImageColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.LogoFileData IsNot Nothing), LogoFileDataColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.BitacoraDays >= 0), BitacoraDaysColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.BitacoraStorage >= 0), BitacoraStorageColumn & ",", String.Empty),
                                                   If((ConfigurationInfo.Image IsNot Nothing), "@" & ImageColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.LogoFileData IsNot Nothing), "@" & LogoFileDataColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.BitacoraDays >= 0), "@" & BitacoraDaysColumn & ",", String.Empty),
                                                 If((ConfigurationInfo.BitacoraStorage >= 0), "@" & BitacoraStorageColumn & ",", String.Empty))

                    ' Every fixed parameter is named with the bare column name. The
                    ' .Parameters(...) lookups below must use exactly the same string, or the
                    ' indexer will not find the parameter. The last constructor argument is the
                    ' source column, which only data adapters use.
                    .Parameters.Add(New SqlClient.SqlParameter(ClientNameColumn, SqlDbType.NVarChar, 150, ClientNameColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ClientAddressColumn, SqlDbType.NVarChar, 150, ClientAddressColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(RazonSocialColumn, SqlDbType.NVarChar, 150, RazonSocialColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ImageNameColumn, SqlDbType.NVarChar, 150, ImageNameColumn))
                    If (ConfigurationInfo.Image IsNot Nothing) Then
                        ' Image and LogoFileData are named with a leading "@" so they match the
                        ' "@" & column placeholders built into the command text above. VarBinary
                        ' with Integer.MaxValue as the size allows a value of any length.
                        .Parameters.Add(New SqlClient.SqlParameter("@" & ImageColumn, SqlDbType.VarBinary, Integer.MaxValue, ImageColumn))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpServerColumn, SqlDbType.NVarChar, 100, SmtpServerColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpPortColumn, SqlDbType.Int, 100, SmtpPortColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpLoginColumn, SqlDbType.NVarChar, 50, SmtpLoginColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpPassColumn, SqlDbType.NVarChar, 50, SmtpPassColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(AdministratorEmailColumn, SqlDbType.NVarChar, 300, AdministratorEmailColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupNotificationColumn, SqlDbType.Int, 100, BackupNotificationColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupNotificationDaysColumn, SqlDbType.Int, 100, BackupNotificationDaysColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupDirectoryColumn, SqlDbType.NVarChar, 100, BackupDirectoryColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupFrecuencyColumn, SqlDbType.Int, 100, BackupFrecuencyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpSSLColumn, SqlDbType.Bit, 100, SmtpSSLColumn))
                    ' Unlike its neighbours, the logo file name parameter is always created with
                    ' the "@" prefix. The lookup that sets its value further down uses the same
                    ' format.
                    .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", LogoFileNameColumn), SqlDbType.NVarChar, 500, LogoFileNameColumn))
                    If (ConfigurationInfo.LogoFileData IsNot Nothing) Then
                        .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", LogoFileDataColumn), SqlDbType.VarBinary, Integer.MaxValue, LogoFileDataColumn))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter(IsProxyColumn, SqlDbType.Bit, 100, IsProxyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyServerColumn, SqlDbType.NVarChar, 100, ProxyServerColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyPortColumn, SqlDbType.Int, 100, ProxyPortColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyDomainColumn, SqlDbType.NVarChar, 100, ProxyDomainColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyLoginColumn, SqlDbType.NVarChar, 50, ProxyLoginColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyPassColumn, SqlDbType.NVarChar, 50, ProxyPassColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(IsTrainingColumn, SqlDbType.Bit, 100, IsTrainingColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(LastProductionProjectIdColumn, SqlDbType.Int, 100, LastProductionProjectIdColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(OptionTypeIdColumn, SqlDbType.Int, 100, OptionTypeIdColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(UserNameColumn, SqlDbType.NVarChar, 50, UserNameColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(CultureFormatColumn, SqlDbType.NVarChar, 50, CultureFormatColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ThemeColumn, SqlDbType.NVarChar, 100, ThemeColumn))
                    ' The Bitacora parameters are added under the same >= 0 test that put their
                    ' names into the command text. The two tests have to stay in step, or the
                    ' statement will have a placeholder with no parameter, or a parameter with no
                    ' placeholder.
                    If (ConfigurationInfo.BitacoraDays >= 0) Then
                        .Parameters.Add(New SqlClient.SqlParameter(BitacoraDaysColumn, SqlDbType.Int, 100, BitacoraDaysColumn))
                    End If
                    If (ConfigurationInfo.BitacoraStorage >= 0) Then .Parameters.Add(New SqlClient.SqlParameter(BitacoraStorageColumn, SqlDbType.Int, 100, BitacoraStorageColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SendStatisticsColumn, SqlDbType.Bit, 100, SendStatisticsColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SendingMethodColumn, SqlDbType.NVarChar, 50, SendingMethodColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ApiKeyColumn, SqlDbType.NVarChar, 200, ApiKeyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SenderColumn, SqlDbType.NVarChar, 100, SenderColumn))

                    .Parameters(ClientNameColumn).Value = ConfigurationInfo.ClientName
                    .Parameters(ClientAddressColumn).Value = ConfigurationInfo.ClientAddress
                    .Parameters(RazonSocialColumn).Value = ConfigurationInfo.RazonSocial
                    .Parameters(ImageNameColumn).Value = ConfigurationInfo.ImageName
                    If (ConfigurationInfo.Image IsNot Nothing) Then
                        .Parameters("@" & ImageColumn).Value = ConfigurationInfo.Image
                    End If
                    .Parameters(SmtpServerColumn).Value = ConfigurationInfo.SmtpServer
                    .Parameters(SmtpPortColumn).Value = ConfigurationInfo.SmtpPort
                    .Parameters(SmtpLoginColumn).Value = ConfigurationInfo.SmtpLogin
                    ' SmtpPass and ProxyPass are written as held in the object, with no
                    ' encryption. GetConfigDbMinetra decrypts those two fields when it reads.
                    .Parameters(SmtpPassColumn).Value = ConfigurationInfo.SmtpPass
                    .Parameters(AdministratorEmailColumn).Value = ConfigurationInfo.AdministratorEmail
                    ' BackupNotification is written as 1 or 0, because GetConfig(Row) checks it
                    ' against 1, not True.
                    .Parameters(BackupNotificationColumn).Value = IIf(ConfigurationInfo.BackupNotification, 1, 0)
                    .Parameters(BackupNotificationDaysColumn).Value = ConfigurationInfo.BackupNotificationDays
                    .Parameters(BackupDirectoryColumn).Value = ConfigurationInfo.BackupDirectory
                    .Parameters(BackupFrecuencyColumn).Value = ConfigurationInfo.BackupFrecuency
                    .Parameters(SmtpSSLColumn).Value = ConfigurationInfo.SmtpSSL
                    .Parameters(IsProxyColumn).Value = ConfigurationInfo.IsProxy
                    .Parameters(ProxyServerColumn).Value = ConfigurationInfo.ProxyServer
                    .Parameters(ProxyPortColumn).Value = ConfigurationInfo.ProxyPort
                    .Parameters(ProxyDomainColumn).Value = ConfigurationInfo.ProxyDomain
                    .Parameters(ProxyLoginColumn).Value = ConfigurationInfo.ProxyLogin
                    .Parameters(ProxyPassColumn).Value = ConfigurationInfo.ProxyPass
                    .Parameters(IsTrainingColumn).Value = ConfigurationInfo.IsTraining
                    .Parameters(LastProductionProjectIdColumn).Value = ConfigurationInfo.LastProductionProjectId
                    .Parameters(OptionTypeIdColumn).Value = ConfigurationInfo.OptionTypeId
                    .Parameters(UserNameColumn).Value = ConfigurationInfo.UserName
                    ' CultureFormat is written as given here. Update writes "es-MX" in its place
                    ' when it is empty, but Insert does not.
                    .Parameters(CultureFormatColumn).Value = ConfigurationInfo.CultureFormat
                    ' An empty Theme is written as "default", the same default that GetConfig(Row)
                    ' uses when it reads.
                    If (String.IsNullOrEmpty(ConfigurationInfo.Theme)) Then
                        .Parameters(ThemeColumn).Value = "default"
                    Else
                        .Parameters(ThemeColumn).Value = ConfigurationInfo.Theme
                    End If
                    .Parameters(String.Format("@{0}", LogoFileNameColumn)).Value = ConfigurationInfo.LogoFileName
                    If (ConfigurationInfo.LogoFileData IsNot Nothing) Then
                        .Parameters(String.Format("@{0}", LogoFileDataColumn)).Value = ConfigurationInfo.LogoFileData
                    End If
                    If (ConfigurationInfo.BitacoraDays >= 0) Then
                        .Parameters(BitacoraDaysColumn).Value = ConfigurationInfo.BitacoraDays
                    End If
                    If (ConfigurationInfo.BitacoraStorage >= 0) Then
                        .Parameters(BitacoraStorageColumn).Value = ConfigurationInfo.BitacoraStorage
                    End If
                    .Parameters(SendStatisticsColumn).Value = ConfigurationInfo.SendStatistics
                    .Parameters(SendingMethodColumn).Value = ConfigurationInfo.SendingMethod
                    ' A blank ApiKey is stored as an empty string. Any other key is passed through
                    ' AES256_Encrypt, and GetConfig(Row) reverses this when it reads.
                    .Parameters(ApiKeyColumn).Value = If(Not String.IsNullOrWhiteSpace(ConfigurationInfo.ApiKey), CLS_Encryption.AES256_Encrypt(ConfigurationInfo.ApiKey), String.Empty)
                    .Parameters(SenderColumn).Value = ConfigurationInfo.Sender

                    Result = .ExecuteNonQuery()
                End With
            Catch ex As Exception
                ' The original exception is kept as InnerException, and its message is appended to
                ' the new message.
                Throw (New Exception(String.Format("Error al crear el registro de configuracion de usuario . {0}", ex.Message), ex))
            Finally
                ' The command and connection are closed only when this method opened them. A
                ' connection borrowed from SqlHelper's transaction stays open for its owner.
                If Not withintransaction Then
                    If (sqlComm IsNot Nothing) Then sqlComm.Dispose()
                    If (Connection IsNot Nothing) Then
                        Connection.Close()
                        Connection.Dispose()
                    End If
                End If
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Overwrites the configuration row whose Id is ConfigurationInfo.Id and returns the number
        ''' of rows affected. Zero means no row had that Id. The optional image, logo data and
        ''' Bitacora fields are left out of the SET list when unset, so the stored values stay as
        ''' they were. For example, Update with Image Nothing keeps the image already saved.
        ''' </summary>
        Public Function Update(ByVal ConfigurationInfo As CLS_WelraviaConfigurationInfo) As Integer
            Dim Result As Integer

            Dim transaction As Tuple(Of SqlClient.SqlConnection, SqlClient.SqlTransaction) = Nothing

            Dim Connection As SqlClient.SqlConnection = Nothing
            Dim sqlComm As SqlClient.SqlCommand = Nothing
            Dim withintransaction As Boolean = False
            Try

                ' The transaction handling is the same as in Insert: join SqlHelper's transaction
                ' for this connection string if one exists, otherwise open and later close a
                ' private connection.
                If (SqlHelper.CHKConnections IsNot Nothing) Then
                    transaction = SqlHelper.GetCHKConnections(Me.ConnectionString)
                    If (transaction IsNot Nothing) Then
                        Connection = transaction.Item1
                        withintransaction = True
                    End If
                End If
                If (Connection Is Nothing) Then
                    Connection = New SqlClient.SqlConnection(ConnectionString)
                    Connection.Open()
                End If
                sqlComm = New SqlClient.SqlCommand()
                With sqlComm
                    .Connection = Connection
                    If (transaction IsNot Nothing) Then
                        .Transaction = transaction.Item2
                    End If
                    .CommandType = CommandType.Text
                    ' SqlUpdate takes four optional "col=@col," fragments in {0} to {3} and the Id
                    ' in {4}. The Id is formatted straight into the statement text instead of
                    ' being bound as a parameter, so only the integer's text reaches the SQL.
                    .CommandText = String.Format(SqlUpdate,
                      IIf(ConfigurationInfo.Image IsNot Nothing, String.Format("{0}=@{0},", ImageColumn), String.Empty),
                      IIf(ConfigurationInfo.LogoFileData IsNot Nothing, String.Format("{0}=@{0},", LogoFileDataColumn), String.Empty),
                      If((ConfigurationInfo.BitacoraDays >= 0), BitacoraDaysColumn & "=@" & BitacoraDaysColumn & ",", String.Empty),
                      If((ConfigurationInfo.BitacoraStorage >= 0), BitacoraStorageColumn & "=@" & BitacoraStorageColumn & ",", String.Empty),
                      ConfigurationInfo.Id)

                    .Parameters.Add(New SqlClient.SqlParameter(ClientNameColumn, SqlDbType.NVarChar, 150, ClientNameColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ClientAddressColumn, SqlDbType.NVarChar, 150, ClientAddressColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(RazonSocialColumn, SqlDbType.NVarChar, 150, RazonSocialColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ImageNameColumn, SqlDbType.NVarChar, 150, ImageNameColumn))
                    ' The same condition controls both the SET fragment above and this parameter.
                    ' If either one is changed alone, the SQL and its parameters stop matching.
                    If (ConfigurationInfo.Image IsNot Nothing) Then
                        .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", ImageColumn), SqlDbType.VarBinary, Integer.MaxValue, ImageColumn))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpServerColumn, SqlDbType.NVarChar, 100, SmtpServerColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpPortColumn, SqlDbType.Int, 100, SmtpPortColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpLoginColumn, SqlDbType.NVarChar, 50, SmtpLoginColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpPassColumn, SqlDbType.NVarChar, 50, SmtpPassColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(AdministratorEmailColumn, SqlDbType.NVarChar, 300, AdministratorEmailColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupNotificationColumn, SqlDbType.Int, 100, BackupNotificationColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupNotificationDaysColumn, SqlDbType.Int, 100, BackupNotificationDaysColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupDirectoryColumn, SqlDbType.NVarChar, 100, BackupDirectoryColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(BackupFrecuencyColumn, SqlDbType.Int, 100, BackupFrecuencyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SmtpSSLColumn, SqlDbType.Bit, 100, SmtpSSLColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", LogoFileNameColumn), SqlDbType.NVarChar, 500, LogoFileNameColumn))
                    If (ConfigurationInfo.LogoFileData IsNot Nothing) Then
                        .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", LogoFileDataColumn), SqlDbType.VarBinary, Integer.MaxValue, LogoFileDataColumn))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter(IsProxyColumn, SqlDbType.Bit, 100, IsProxyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyServerColumn, SqlDbType.NVarChar, 100, ProxyServerColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyPortColumn, SqlDbType.Int, 100, ProxyPortColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyDomainColumn, SqlDbType.NVarChar, 100, ProxyDomainColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyLoginColumn, SqlDbType.NVarChar, 50, ProxyLoginColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ProxyPassColumn, SqlDbType.NVarChar, 50, ProxyPassColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(IsTrainingColumn, SqlDbType.Bit, 100, IsTrainingColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(LastProductionProjectIdColumn, SqlDbType.Int, 100, LastProductionProjectIdColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(OptionTypeIdColumn, SqlDbType.Int, 100, OptionTypeIdColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(UserNameColumn, SqlDbType.NVarChar, 50, UserNameColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(CultureFormatColumn, SqlDbType.NVarChar, 50, CultureFormatColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ThemeColumn, SqlDbType.NVarChar, 100, ThemeColumn))
                    If (ConfigurationInfo.BitacoraDays >= 0) Then
                        .Parameters.Add(New SqlClient.SqlParameter(BitacoraDaysColumn, SqlDbType.Int, 100, BitacoraDaysColumn))
                    End If
                    If (ConfigurationInfo.BitacoraStorage >= 0) Then .Parameters.Add(New SqlClient.SqlParameter(BitacoraStorageColumn, SqlDbType.Int, 100, BitacoraStorageColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SendStatisticsColumn, SqlDbType.Bit, 100, SendStatisticsColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SendingMethodColumn, SqlDbType.NVarChar, 50, SendingMethodColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(ApiKeyColumn, SqlDbType.NVarChar, 200, ApiKeyColumn))
                    .Parameters.Add(New SqlClient.SqlParameter(SenderColumn, SqlDbType.NVarChar, 100, SenderColumn))

                    .Parameters(ClientNameColumn).Value = ConfigurationInfo.ClientName
                    .Parameters(ClientAddressColumn).Value = ConfigurationInfo.ClientAddress
                    .Parameters(RazonSocialColumn).Value = ConfigurationInfo.RazonSocial
                    .Parameters(ImageNameColumn).Value = ConfigurationInfo.ImageName
                    If (ConfigurationInfo.Image IsNot Nothing) Then
                        .Parameters(String.Format("@{0}", ImageColumn)).Value = ConfigurationInfo.Image
                    End If
                    .Parameters(SmtpServerColumn).Value = ConfigurationInfo.SmtpServer
                    .Parameters(SmtpPortColumn).Value = ConfigurationInfo.SmtpPort
                    .Parameters(SmtpLoginColumn).Value = ConfigurationInfo.SmtpLogin
                    ' The passwords are stored exactly as the object holds them, the same as in
                    ' Insert.
                    .Parameters(SmtpPassColumn).Value = ConfigurationInfo.SmtpPass
                    .Parameters(AdministratorEmailColumn).Value = ConfigurationInfo.AdministratorEmail
                    .Parameters(BackupNotificationColumn).Value = IIf(ConfigurationInfo.BackupNotification, 1, 0)
                    .Parameters(BackupNotificationDaysColumn).Value = ConfigurationInfo.BackupNotificationDays
                    .Parameters(BackupDirectoryColumn).Value = ConfigurationInfo.BackupDirectory
                    .Parameters(BackupFrecuencyColumn).Value = ConfigurationInfo.BackupFrecuency
                    .Parameters(SmtpSSLColumn).Value = ConfigurationInfo.SmtpSSL
                    .Parameters(IsProxyColumn).Value = ConfigurationInfo.IsProxy
                    .Parameters(ProxyServerColumn).Value = ConfigurationInfo.ProxyServer
                    .Parameters(ProxyPortColumn).Value = ConfigurationInfo.ProxyPort
                    .Parameters(ProxyDomainColumn).Value = ConfigurationInfo.ProxyDomain
                    .Parameters(ProxyLoginColumn).Value = ConfigurationInfo.ProxyLogin
                    .Parameters(ProxyPassColumn).Value = ConfigurationInfo.ProxyPass
                    .Parameters(IsTrainingColumn).Value = ConfigurationInfo.IsTraining
                    .Parameters(LastProductionProjectIdColumn).Value = ConfigurationInfo.LastProductionProjectId
                    .Parameters(OptionTypeIdColumn).Value = ConfigurationInfo.OptionTypeId
                    .Parameters(UserNameColumn).Value = ConfigurationInfo.UserName
                    ' An empty culture is replaced with "es-MX" on update only. A row created
                    ' through Insert with no culture keeps its empty value until it is next
                    ' updated.
                    If (String.IsNullOrEmpty(ConfigurationInfo.CultureFormat)) Then
                        .Parameters(CultureFormatColumn).Value = "es-MX"
                    Else
                        .Parameters(CultureFormatColumn).Value = ConfigurationInfo.CultureFormat
                    End If
                    If (String.IsNullOrEmpty(ConfigurationInfo.Theme)) Then
                        .Parameters(ThemeColumn).Value = "default"
                    Else
                        .Parameters(ThemeColumn).Value = ConfigurationInfo.Theme
                    End If
                    .Parameters(String.Format("@{0}", LogoFileNameColumn)).Value = ConfigurationInfo.LogoFileName

                    If (ConfigurationInfo.LogoFileData IsNot Nothing) Then
                        .Parameters(String.Format("@{0}", LogoFileDataColumn)).Value = ConfigurationInfo.LogoFileData
                    End If
                    ' A negative BitacoraDays or BitacoraStorage means "leave unchanged". The >= 0
                    ' test matches the one used to build the SET list.
                    If (ConfigurationInfo.BitacoraDays >= 0) Then
                        .Parameters(BitacoraDaysColumn).Value = ConfigurationInfo.BitacoraDays
                    End If
                    If (ConfigurationInfo.BitacoraStorage >= 0) Then
                        .Parameters(BitacoraStorageColumn).Value = ConfigurationInfo.BitacoraStorage
                    End If
                    .Parameters(SendStatisticsColumn).Value = ConfigurationInfo.SendStatistics
                    .Parameters(SendingMethodColumn).Value = ConfigurationInfo.SendingMethod
                    ' The ApiKey is encrypted again on every update, so a caller must pass the
                    ' plain key as returned by GetConfig(Row), not the stored ciphertext.
                    .Parameters(ApiKeyColumn).Value = If(Not String.IsNullOrWhiteSpace(ConfigurationInfo.ApiKey), CLS_Encryption.AES256_Encrypt(ConfigurationInfo.ApiKey), String.Empty)
                    .Parameters(SenderColumn).Value = ConfigurationInfo.Sender

                    Result = .ExecuteNonQuery()
                End With
            Catch ex As Exception
                Throw (New Exception(String.Format("Error al actualizar el registro de configuracion de usuario. {0}", ex.Message), ex))
            Finally
                ' The borrowed transaction connection and its command are left open here as well.
                ' Only a connection this method opened itself is closed and disposed.
                If Not withintransaction Then
                    If (sqlComm IsNot Nothing) Then sqlComm.Dispose()
                    If (Connection IsNot Nothing) Then
                        Connection.Close()
                        Connection.Dispose()
                    End If
                End If
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Returns the stored image bytes from the first row of SqlGetImageData. It returns Nothing
        ''' when there is no table, no row, or a null image cell.
        ''' </summary>
        Public Function GetImageData() As Byte()
            Dim Result As Byte() = Nothing
            Dim strQuery As String = ""
            Try
                strQuery = SqlGetImageData
                Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(strQuery, ConnectionString)
                If (dtResult IsNot Nothing) Then
                    If (dtResult.Rows.Count > 0) Then
                        If (Not IsDBNull(dtResult.Rows(0)(ImageColumn))) Then
                            ' A non-null cell is expected to hold a byte array. Any other type
                            ' makes CType throw, and the exception is rethrown.
                            Result = CType(dtResult.Rows(0)(ImageColumn), Byte())
                        End If
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine($"Ocurrio un error al obtener imagen de configuracion: {ex.Message}")
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns the logo bytes from the first row of the table. Nothing stands for a missing
        ''' table, no rows, or a null cell.
        ''' </summary>
        Public Function GetLogoFileData() As Byte()
            Dim Result As Byte() = Nothing
            Dim strQuery As String = ""
            Try
                ' The query has no WHERE or ORDER BY, so all rows are fetched and the first one
                ' returned is used.
                strQuery = String.Format("SELECT {0} FROM " & TableName, LogoFileDataColumn)
                Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(strQuery, ConnectionString)
                If (dtResult IsNot Nothing) Then
                    If (dtResult.Rows.Count > 0) Then
                        If (Not IsDBNull(dtResult.Rows(0)(LogoFileDataColumn))) Then
                            Result = CType(dtResult.Rows(0)(LogoFileDataColumn), Byte())
                        End If
                    End If
                End If
            Catch ex As Exception
                Dim Message As String = $"Ocurrio un error al obtener imagen del logo: {ex.Message}"
                Console.WriteLine(Message)
                Throw (New Exception(Message))
            End Try
            Return Result
        End Function

        Public Function UpdateTrainingProject(ByVal LastProductionProjectId As Integer) As Boolean
            ' The statement has no WHERE clause, so every row in the table is marked as training
            ' and gets the given project Id. The Id is an Integer, so its formatted text is always
            ' numeric.
            Dim strQuery As String = String.Format("UPDATE " & TableName & " SET " & IsTrainingColumn & "=1," & LastProductionProjectIdColumn & "={0}", LastProductionProjectId)
            SqlHelper.ExecuteNonQuery(strQuery, ConnectionString)
            ' Returns True whenever the call completes. Failures are not caught here and reach the
            ' caller as thrown by SqlHelper.
            Return True
        End Function

        ''' <summary>
        ''' Reads OptionTypeId with a single-column query over the whole table and converts the
        ''' scalar result with CInt. When there are several rows, only the value ExecuteScalar picks
        ''' is used.
        ''' </summary>
        Public Function GetOptionType() As Integer
            Dim strQuery As String = "SELECT " & OptionTypeIdColumn & " FROM " & TableName
            Try
                Return CInt(SqlHelper.ExecuteScalar(strQuery, ConnectionString))
            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine($"Ocurrio un error al obtener el tipo de Opcion {Message}")
                ' The exception is rethrown with the bare original message. The type and the inner
                ' exception are lost.
                Throw (New Exception(Message))
            End Try
        End Function

        Public Function UpdateOptionTypeId() As Integer
            Dim strQuery As String = "UPDATE " & TableName & " SET " & OptionTypeIdColumn & "=2; SELECT @@ROWCOUNT"
            Try
                Return CInt(SqlHelper.ExecuteScalar(strQuery, ConnectionString))
            Catch ex As Exception
                Dim exMessage As String = ex.Message
                Console.WriteLine($"Ocurrio un error al actualizar el tipo de Opcion {exMessage}")
                Throw (New Exception(exMessage))
            End Try
        End Function

    End Class

End Namespace
