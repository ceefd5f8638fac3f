' Writes, reads, reports on and maintains rows of the Bitacora log table through SQL text that is
' built by string formatting and run through SqlHelper against ConnectionString. The PushBitacora
' overloads insert a row and return its new identity, the query methods shape rows into
' CLS_BitacoraInfo objects through the DataRow overload of GetBitacora, and the rest maintain the
' Enviado, SendAttempts and SCC columns or purge old rows. The shared state is the
' ConnectionString property, which the constructor fills from global config. GetSCCBitacora and
' UpdateSCCBitacora take their own connection string, and the simple reports join a users table in
' the database named by CONFIG.DbPass.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.Funciones
Imports System.Text.RegularExpressions
Namespace Welravia.DataLayer
    Public Class CLS_Bitacora


        ''' <summary>
        ''' Target database for every method here except GetSCCBitacora and UpdateSCCBitacora, whose
        ''' ConnectionString parameter shadows this property.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' ConnectionString stays Nothing unless the global config exists and holds a non-empty
        ''' WelraviaConnectionString, so callers may need to set the property afterwards.
        ''' </summary>
        Public Sub New()
            If LORVAVEX.PROCNASA.[GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.WelraviaConnectionString) Then
                ConnectionString = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.WelraviaConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Returns the SCOPE_IDENTITY of the inserted row, or 0 when the check on
        ''' PassConnectionString fails or when anything throws, because the empty Catch swallows
        ''' every error. The check and the insert use different connection strings.
        ''' </summary>
        Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal StationName As String) As Integer
            Dim id = 0
            Try

                If SqlHelper.VerifyDatabaseConnection(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString) Then
                    Dim query = New StringBuilder("INSERT INTO Bitacora(UserId, CreationDate, LogType, LogMessage, Station )")
                    query.AppendLine()
                    ' The sortable "s" format gives the local time as yyyy-MM-ddTHH:mm:ss. Both
                    ' text values go through sqlEscape before being placed inside the quotes.
                    query.AppendLine(String.Format("VALUES ( {0}, '{1}' ,{2}, '{3}', '{4}' )", UserId, Date.Now.ToString("s"), CInt(LogType), sqlEscape(LogMessage), sqlEscape(StationName)))
                    query.AppendLine("SELECT SCOPE_IDENTITY()")
                    Dim Identity = SqlHelper.ExecuteScalar(query.ToString(), ConnectionString)
                    id = CInt(Identity)
                End If
            Catch ex As Exception
            End Try
            Return id

        End Function
        ''' <summary>
        ''' Extended insert that also stores module, form, element, version and the user's initials
        ''' and name. Null text arguments are stored as empty strings through If(x, String.Empty). A
        ''' Nothing User throws when User.ID is read, is caught, and gives 0.
        ''' </summary>
        Public Function PushBitacora(ByVal User As CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal StationName As String, ByVal SateliteProductName As String, ByVal formName As String, ByVal element As CLS_OptionTypeInfo.eMinetraElement, ByVal Version As String) As Integer
            Dim id = 0
            Try
                ' Nothing is written when LoadFromDbMinetra is set, and the result is 0.
                If LORVAVEX.PROCNASA.[GLOBAL].LoadFromDbMinetra Then Return 0
                If SqlHelper.VerifyDatabaseConnection(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString) Then
                    Dim query = New StringBuilder("INSERT INTO Bitacora(UserId, CreationDate, LogType, LogMessage, Station, ModuBita, FormBita, UsrIniBita, ElmtBita, Version, UsrNameBita )")
                    query.AppendLine()
                    query.AppendFormat("VALUES ( {0}, '{1}' ,{2}, '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', '{9}', '{10}')",
                                       User.ID, Date.Now.ToString("s"), CInt(LogType), sqlEscape(LogMessage),
                                       sqlEscape(StationName), sqlEscape(If(SateliteProductName, String.Empty)), sqlEscape(If(formName, String.Empty)), sqlEscape(If(User.Iniciales, String.Empty)),
                                       CInt(element), sqlEscape(If(Version, String.Empty)), sqlEscape(If(User.Nombre, String.Empty)))

                    ' Ends the VALUES line so that SELECT SCOPE_IDENTITY() starts on its own line,
                    ' matching the first overload, where AppendLine closes that line instead.
                    query.AppendLine()
                    query.AppendLine("SELECT SCOPE_IDENTITY()")
                    Dim Identity = SqlHelper.ExecuteScalar(query.ToString(), ConnectionString)
                    id = CInt(Identity)
                End If
            Catch ex As Exception
            End Try
            Return id

        End Function
        ''' <summary>
        ''' Dates are compared by calendar day only and BETWEEN is inclusive, so passing the same
        ''' date twice returns every entry from that day. Users come from the usuarios table of the
        ''' database named by CONFIG.DbPass, and with the left join, log rows without a matching
        ''' user are still returned. Errors propagate to the caller.
        ''' </summary>
        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            Return SqlHelper.ExecuteDatatable("select b.*, u.Nombre, u.Puesto, u.UserName from bitacora b left outer join " + LORVAVEX.PROCNASA.[GLOBAL].CONFIG.DbPass + ".dbo.usuarios u on b.UserId = u.ID where CONVERT(date, b.CreationDate) between '" + Format(InitialDate, "yyyy-MM-dd") + "' and '" + Format(FinalDate, "yyyy-MM-dd") + "'", ConnectionString)
        End Function


        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date, UserId As String) As DataTable
            Dim userIdValue As Long
            ' A UserId that does not parse leaves userIdValue at 0. For example, "abc" filters on
            ' b.UserId = 0 rather than failing.
            Long.TryParse(UserId, userIdValue)
            Return SqlHelper.ExecuteDatatable("select b.*, u.Nombre, u.Puesto, u.UserName from bitacora b left outer join " + LORVAVEX.PROCNASA.[GLOBAL].CONFIG.DbPass + ".dbo.usuarios u on b.UserId = u.ID where CONVERT(date, b.CreationDate) between '" + Format(InitialDate, "yyyy-MM-dd") + "' and '" + Format(FinalDate, "yyyy-MM-dd") + "' and b.UserId = " + userIdValue.ToString() + " ", ConnectionString)

        End Function
        'VALIDAR SI EXISTE EN LA BITACORA
        Public Function ExisteEnBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType) As Boolean

            ' The dates are concatenated into the format string before String.Format runs, so only
            ' {0}, the numeric LogType, is substituted. Here usuarios has no database prefix, so
            ' it resolves in the database ConnectionString points to.
            Dim query As String = String.Format("select count(b.Id) from bitacora b left outer join usuarios u on b.UserId = u.ID where CONVERT(date, b.CreationDate) between '" + Format(InitialDate, "yyyy-MM-dd") + "' and '" + Format(FinalDate, "yyyy-MM-dd") + "' and b.LogType  = {0}", CInt(TipoBitacora))
            Dim result = SqlHelper.ExecuteScalar(query, ConnectionString)
            ' A Nothing or non-numeric scalar counts as not found, and only a count above zero
            ' returns True.
            Return result IsNot Nothing AndAlso IsNumeric(result) AndAlso CInt(result) > 0
        End Function
        'OBTENER DATOS DE LA BITACORA
        Public Function GetBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType, ByVal Mensaje As String) As List(Of CLS_BitacoraInfo)
            ' Stays Nothing when no row matches, so callers get Nothing rather than an empty list.
            Dim item As List(Of CLS_BitacoraInfo) = Nothing
            Dim dt As DataTable
            ' Mensaje is wrapped as '%text%' for a substring match. A Nothing Mensaje becomes
            ' '%%', which keeps every row whose LogMessage is not NULL.
            dt = SqlHelper.ExecuteDatatable(String.Format("select b.*, u.Nombre, u.Puesto, u.UserName from bitacora b left outer join usuarios u on b.UserId = u.ID where b.LogType = {0} and CONVERT(date, b.CreationDate) between '{1}' and '{2}' and b.LogMessage like '%{3}%'", CInt(TipoBitacora), Format(InitialDate, "yyyy-MM-dd"), Format(FinalDate, "yyyy-MM-dd"), sqlEscape(If(Mensaje, String.Empty))), ConnectionString)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim data = New List(Of CLS_BitacoraInfo)
                For Each row As DataRow In dt.Rows
                    ' Each row is mapped by the DataRow overload below, so every column it reads
                    ' without a Contains check must be present in this query's result.
                    data.Add(Me.GetBitacora(row))
                Next
                item = data
            End If
            Return item
        End Function

        ''' <summary>
        ''' Maps one log row to CLS_BitacoraInfo and throws for a Nothing row. SCC, Enviado and
        ''' SendAttempts are optional and read only when the table has them. Every other column read
        ''' here must exist, or the DataRow indexer throws.
        ''' </summary>
        Public Function GetBitacora(ByVal Row As DataRow) As CLS_BitacoraInfo
            If Row IsNot Nothing Then
                Dim BitacoraInfo As New CLS_BitacoraInfo
                With BitacoraInfo
                    If Not IsDBNull(Row("CreationDate")) Then
                        .CreationDate = CDate(Row("CreationDate"))
                    End If
                    If Not IsDBNull(Row("Id")) Then
                        .Id = CInt(Row("Id"))
                    End If
                    If Not IsDBNull(Row("LogType")) Then
                        .LogType = CType(CInt(Row("LogType")), CLS_BitacoraInfo.eType)
                    End If
                    ' These three are read with ToString, so a DBNull becomes an empty string
                    ' instead of being skipped like the other nullable columns.
                    .Message = Row("LogMessage").ToString.Trim
                    .Station = Row("Station").ToString.Trim
                    .ModuBita = Row("ModuBita").ToString.Trim
                    If Not IsDBNull(Row("UserId")) Then
                        .UserId = CInt(Row("UserId"))
                    End If
                    If Row.Table.Columns.Contains("SCC") Then
                        If Not IsDBNull(Row("SCC")) Then
                            .SCC = CBool(Row("SCC"))
                        End If
                    End If
                    If Not IsDBNull(Row("FormBita")) Then
                        .FormBita = CStr(Row("FormBita"))
                    End If
                    If Not IsDBNull(Row("ElmtBita")) Then
                        .ElmtBita = CInt(Row("ElmtBita"))
                    End If
                    If Not IsDBNull(Row("UsriniBita")) Then
                        .UsriniBita = CStr(Row("UsriniBita"))
                    End If
                    If Not IsDBNull(Row("UsrNameBita")) Then
                        .UsrNameBita = CStr(Row("UsrNameBita"))
                    End If
                    If Row.Table.Columns.Contains("Enviado") Then
                        If Not IsDBNull(Row("Enviado")) Then
                            .Enviado = CBool(Row("Enviado"))
                        End If
                    End If
                    If Row.Table.Columns.Contains("SendAttempts") Then
                        If Not IsDBNull(Row("SendAttempts")) Then
                            .SendAttempts = CInt(Row("SendAttempts"))
                        End If
                    End If
                    If Not IsDBNull(Row("Version")) Then
                        .Version = Row("Version").ToString.Trim
                    End If
                End With
                Return BitacoraInfo
            Else
                Throw New Exception("ERROR. Invalid parameter.")
            End If
        End Function


        ''' <summary>
        ''' Returns the reserved size of the bitacora table in megabytes. Any failure is rethrown as
        ''' a new Exception that carries only the original message text.
        ''' </summary>
        Public Function SpaceUsed(ByVal Dias As Integer) As Single
            Try
                Dim query = New StringBuilder
                query.AppendFormat("SELECT * FROM bitacora where CreationDate < GETDATE()-{0}", Dias)
                query.AppendLine(" and LogType NOT IN (Select c.LogType from CatBita c where C.LogType = LogType)")
                query.AppendLine(" and Enviado = 1")
                query.AppendLine(String.Empty)
                ' The third argument, 3600, is passed on to SqlHelper. sp_spaceused returns one
                ' row whose reserved column is text such as "1536 KB".
                Dim dt = SqlHelper.ExecuteDatatable("EXEC sp_spaceused bitacora", ConnectionString, 3600)
                Dim regShortForm As New Regex(" KB")
                ' The " KB" suffix is stripped and the kilobytes divided by 1024. For example,
                ' "1536 KB" gives 1536 / 1024 = 1.5.
                Return CSng(regShortForm.Replace(dt.Rows(0)("reserved").ToString, String.Empty)) / 1024
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error al calcular el tamaño de la bitácora. Message Error: {0}.", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Deletes sent entries older than Dias days and returns True when at least one row was
        ''' removed. When nothing matches, the transaction is rolled back and False is returned.
        ''' </summary>
        Public Function CleanBitacora(ByVal Dias As Integer) As Boolean
            Dim query As New StringBuilder("BEGIN TRANSACTION;")
            query.AppendLine()
            query.Append("DECLARE @CleaningResults int; ")
            ' GETDATE()-Dias subtracts whole days from the current datetime, so Dias = 30 removes
            ' rows created more than 30 days ago, to the moment.
            query.Append("DELETE FROM bitacora where CreationDate < GETDATE()-")
            query.AppendFormat("{0}", Dias)
            ' LogType values listed in CatBita are kept. The @@ROWCOUNT from the DELETE is both
            ' returned through SELECT and used to decide between rollback and commit.
            query.AppendLine(" and LogType NOT IN (Select c.LogType from CatBita c where C.LogType = LogType) and Enviado = 1; SET @CleaningResults = @@ROWCOUNT; SELECT @CleaningResults; IF @CleaningResults = 0")
            query.AppendLine("BEGIN")
            query.AppendLine("ROLLBACK TRANSACTION")
            query.AppendLine("END")
            query.AppendLine("ELSE")
            query.AppendLine("BEGIN")
            query.AppendLine("COMMIT TRANSACTION")
            query.AppendLine("END")
            ' The scalar is the deleted-row count selected before the commit or rollback. The
            ' third argument, 900, is passed on to SqlHelper.
            Return Convert.ToInt32(SqlHelper.ExecuteScalar(query.ToString(), ConnectionString, 900)) > 0
        End Function

        'Marcar todos los eventos entrantes como enviados o pendientes de envio.
        Public Sub CleanSent()

            Try
                ' Only the listed LogType values are marked as sent, and rows already at 1 are
                ' left alone. Any error is swallowed, so callers get no failure signal.
                Dim query As New StringBuilder("UPDATE [bitacora] SET [Enviado] = 1 where Enviado <> 1 and logType in (1,2,3,4,5,6,13,14,15,16,19,22,23)")
                query.AppendLine() 'VALIDAR QUE SOLO SE ACTUALICE SI NO SE HA CAMBIADO A ENVIADO
                SqlHelper.ExecuteNonQuery(query.ToString(), ConnectionString)
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Returns every column of the rows whose SCC is 0, read from the database given as the
        ''' argument. Rows with a NULL SCC do not match.
        ''' </summary>
        Public Function GetSCCBitacora(ByVal ConnectionString As String) As DataTable
            Try
                Dim query = New StringBuilder("Select * from bitacora where SCC = 0 ")
                query.AppendLine()
                Return SqlHelper.ExecuteDatatable(query.ToString(), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error al buscar las transacciones de Supertienda Central. Message Error: {0}.", ex.Message))
            End Try
        End Function
        'TRAER_TRANSACCIONES-BITACORA(SCC)
        Public Function GetTopBitacora() As DataTable
            Try
                Dim query = New StringBuilder("Select Id, LogType, CreationDate, LogMessage, SCC, UserId, Station from bitacora where SCC = 0 ")
                query.AppendLine()
                Return SqlHelper.ExecuteDatatable(query.ToString(), ConnectionString)
            Catch
                Return Nothing
            End Try
        End Function
        'Actualizar_Trans_BITA(SCC)
        Public Function UpdateSCCBitacora(ByVal Id As Integer, ByVal ConnectionString As String) As Boolean
            Try
                Dim query = New StringBuilder()
                query.AppendFormat("Update bitacora set SCC = 1 where Id = {0}", Id)
                Return SqlHelper.ExecuteNonQuery(query.ToString(), ConnectionString) > 0
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error al actualizar el estatus de la transacción de Bitacora (SCC) . Message Error: {0}.", ex.Message))
            End Try
        End Function

        'Actualizar Bitacora y dar Safety
        Public Sub UpdateSentAttempt(ByVal dt As DataTable)
            Try
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim query = New StringBuilder()
                    For Each row As DataRow In dt.Rows
                        ' Statements are separated by ";" and a new line, so the first UPDATE gets
                        ' no leading separator.
                        If query.Length <> 0 Then
                            query.AppendLine(";")
                        End If
                        Dim Id = CInt(row("Id"))
                        ' A DBNull Enviado makes CInt throw inside the loop. Because the batch
                        ' runs only after the loop, no row is updated, and the message just goes
                        ' to the console.
                        Dim Sent = CInt(row("Enviado"))
                        ' Enviado 0 stays 0 and any other value becomes 1. A NULL SendAttempts
                        ' counts as 0, so a row with Id 7, Enviado 2 and NULL attempts ends with
                        ' Enviado 1 and SendAttempts 1.
                        query.AppendFormat("UPDATE [bitacora] SET [Enviado] = {1}, [SendAttempts] = Coalesce([SendAttempts], 0) + 1 where [Id] = {0}", Id, If(Sent = 0, 0, 1))
                    Next
                    ' The BEGIN is inserted at position 0 only after the loop has built every
                    ' UPDATE, so the whole batch sits inside one transaction.
                    query.Insert(0, String.Format("BEGIN TRANSACTION;{0}{1}", Environment.NewLine, Environment.NewLine))
                    query.AppendLine(String.Format("COMMIT TRANSACTION{0}", Environment.NewLine))
                    SqlHelper.ExecuteNonQuery(query.ToString(), ConnectionString)
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Resets SendAttempts to 0 on up to the 3000 newest unsent entries that are more than five
        ''' minutes old and have at least five attempts. It then returns CBool of a count, so any
        ''' nonzero count gives True.
        ''' </summary>
        Public Function VerifySendingStatistics() As Boolean
            Try
                Dim query = New StringBuilder("BEGIN TRANSACTION;")
                query.AppendLine()
                query.AppendLine("UPDATE bitacora set SendAttempts = 0 WHERE Id IN (")
                query.AppendLine("Select top 3000 Id from bitacora where Enviado <> 1")
                query.AppendLine(String.Empty)
                query.AppendLine("and GETDATE() > DATEADD(mi,5,[CreationDate])")
                query.AppendLine("and SendAttempts >= 5")
                query.AppendLine(String.Empty)
                query.AppendLine("Order by CreationDate desc")
                query.AppendLine(");")
                query.AppendLine("declare @error as int;")
                ' NOT Enviado <> 1 counts rows whose Enviado equals 1. Rows with a NULL Enviado
                ' fall out of both this count and the reset above.
                query.AppendLine("set @error = (Select count(1) from Bitacora where not enviado <> 1")
                query.AppendLine("and getdate() > dateadd(mi,5,[creationdate]) and sendattempts >= 5)")
                query.AppendLine("select @error;")
                query.AppendLine(String.Empty)
                ' Commits unless @@ERROR, read right after the preceding SELECT, is nonzero.
                query.AppendLine("IF @@ERROR <> 0")
                query.AppendLine("ROLLBACK TRANSACTION")
                query.AppendLine("ELSE")
                query.AppendLine("COMMIT TRANSACTION")
                Return CBool(SqlHelper.ExecuteScalar(query.ToString(), ConnectionString))
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error al verificar los estatus de envío de la Bitacora. Message Error: {0}.", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Runs the same reset as VerifySendingStatistics without the count, discards the scalar
        ''' result, and rethrows any failure with only the original message text.
        ''' </summary>
        Public Sub ResetSendingStatistics()
            Try
                Dim query = New StringBuilder("BEGIN TRANSACTION;")
                query.AppendLine()
                query.AppendLine("UPDATE bitacora set SendAttempts = 0 WHERE Id IN (Select top 3000 Id from bitacora where Enviado <> 1 and GETDATE() > DATEADD(mi,5,[CreationDate]) and SendAttempts >= 5 Order by CreationDate desc)")
                query.AppendLine("IF @@ERROR <> 0")
                query.AppendLine("ROLLBACK TRANSACTION")
                query.AppendLine("ELSE")
                query.AppendLine("COMMIT TRANSACTION")
                SqlHelper.ExecuteScalar(query.ToString(), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Ocurrio un error al actualizar los estatus de envío de la Bitacora. Message Error: {0}.", ex.Message))
            End Try
        End Sub
    End Class
End Namespace
