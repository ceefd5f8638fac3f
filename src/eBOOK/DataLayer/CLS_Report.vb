Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess

Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Adds save-time validation, lookups and stored-procedure generation on top of
    ''' CLS_CONF_REPORTES. Every SQL text is built by formatting or concatenating ag.ec results with
    ''' property values, and it runs against CONFIG.SystemConnectionString.
    ''' </summary>
    Public Class CLS_Report
        Inherits CLS_CONF_REPORTES

#Region " Miembros "

        ''' <summary>
        ''' Nombre de base para todas los stored procedures de reportes
        ''' </summary>
        Public Const SPBaseName As String = "usp_RPT_"

#End Region

#Region " Constructores "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passes the id straight to the base constructor. FindBy relies on this overload to build
        ''' each result from a row's id column.
        ''' </summary>
        Public Sub New(ByVal ReportId As Integer)
            MyBase.New(ReportId)
        End Sub

        Public Sub New(ByVal ReportName As String)
            MyBase.New(ReportName)
        End Sub

#End Region

#Region " Metodos Privados"

        ''' <summary>
        ''' Either returns True or throws; it never returns False. A blank Nombre, or a scalar
        ''' result of 1 from the query formatted with Nombre, raises an exception. The Catch block
        ''' also catches those exceptions and rethrows a plain Exception whose message has a prefix
        ''' added, so callers lose the original exception type.
        ''' </summary>
        Private Function validate() As Boolean
            Try
                Dim query As String
                If Me.Nombre.Trim = String.Empty Then Throw New Exception(ag.ec(1335758677))
                query = String.Format(ag.ec(1335758755), Me.Nombre)
                ' Nombre is put into the query text without trimming, so the existence check sees
                ' the exact stored name, while the blank check above trims it.
                If CInt(SQL.SQLDisconectedSchema.ExecuteScalar(query, CONFIG.SystemConnectionString)) = 1 Then Throw New Exception(ag.ec(1335792515))
                Return True
            Catch ex As Exception
                Dim msg As String = ag.ec(1335792186) & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

#Region " Metodos Sobrecargados"

        ''' <summary>
        ''' Because validate throws on every failure, this returns the base Insert result or throws.
        ''' The Integer default of 0 is returned only if validate ever returns False.
        ''' </summary>
        Public Overrides Function Insert() As Integer
            If validate() Then Return MyBase.Insert()
        End Function

#End Region

#Region " Metodos Publicos"

        ''' <summary>
        ''' Builds one script in sb and runs it inside a transaction. The script has a parameter
        ''' block built from rows tied to Id, a header picked by an existence check, and the
        ''' report's SentenciaSql body. A second statement then runs in the same transaction.
        ''' </summary>
        Public Sub UpdateBaseStoredProcedure()
            Dim sqlStm As New System.Text.StringBuilder
            Dim sb As New System.Text.StringBuilder
            Try
                Dim query As String
                ' Each returned row is matched on its trimmed, upper-cased value in one column.
                ' Rows whose value is blank or matches none of the four cases add nothing.
                query = String.Format(ag.ec(1335758513), Id)
                Dim dt As DataTable = SQL.SQLDisconectedSchema.ExecuteDatatable(query, CONFIG.SystemConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        If dr(ag.ec(1335759134)).ToString.Trim <> String.Empty Then
                            Select Case dr(ag.ec(1335759134)).ToString.Trim.ToUpper
                                Case ag.ec(1335759118)
                                    ' The IIf adds the separator text only when sqlStm already
                                    ' holds something, so the first entry has no leading
                                    ' separator. For example, two matching rows give "entry1" and
                                    ' then "separator + entry2". The four cases differ only in the
                                    ' format string they use.
                                    sqlStm.AppendFormat(ag.ec(1335792150), IIf(sqlStm.ToString.Trim <> String.Empty, ag.ec(1335829824), String.Empty), dr(ag.ec(1335759181)).ToString.Trim)
                                Case ag.ec(1335759106)
                                    sqlStm.AppendFormat(ag.ec(1335759294), IIf(sqlStm.ToString.Trim <> String.Empty, ag.ec(1335829824), String.Empty), dr(ag.ec(1335759181)).ToString.Trim)
                                Case ag.ec(1335822349)
                                    sqlStm.AppendFormat(ag.ec(1335759271), IIf(sqlStm.ToString.Trim <> String.Empty, ag.ec(1335829824), String.Empty), dr(ag.ec(1335759181)).ToString.Trim)
                                Case ag.ec(1335759222)
                                    sqlStm.AppendFormat(ag.ec(1335759244), IIf(sqlStm.ToString.Trim <> String.Empty, ag.ec(1335829824), String.Empty), dr(ag.ec(1335759181)).ToString.Trim)
                            End Select
                        End If
                    Next
                End If
                ' The name is trimmed and upper-cased here and in both headers, so the check and
                ' the generated header use the same form of the name. A scalar of 1 picks the
                ' first header format, and any other value picks the second.
                query = ag.ec(1335759352) & Me.Nombre.Trim.ToUpper & ag.ec(1335759319)
                ' ExecuteScalar returns Object, and this assigns it to an Integer through an
                ' implicit conversion.
                Dim v As Integer = SQL.SQLDisconectedSchema.ExecuteScalar(query, CONFIG.SystemConnectionString)
                Dim headerStm As String
                If v = 1 Then
                    headerStm = String.Format(ag.ec(1335758867), ag.ec(1335758957), Me.Nombre.Trim.ToUpper)
                Else
                    headerStm = String.Format(ag.ec(1335758942), ag.ec(1335758957), Me.Nombre.Trim.ToUpper)
                End If
                ' The lines are appended in a fixed order and run as one command. The order is
                ' three opening lines (the middle one carries the current time), the header, the
                ' optional parameter block, two more lines, SentenciaSql, a line break and a
                ' closing line.
                sb.AppendLine(ag.ec(1335759031))
                sb.AppendLine(String.Format(ag.ec(1335758990), Now))
                sb.AppendLine(ag.ec(1335759092))

                sb.AppendLine(ag.ec(1335759653))
                sb.AppendLine(headerStm)
                ' Skips the parameter block entirely when no row produced an entry.
                If sqlStm.ToString.Trim <> String.Empty Then
                    sb.AppendLine(sqlStm.ToString)
                End If


                sb.AppendLine(ag.ec(1335759726))
                sb.AppendLine(ag.ec(1335759717))
                sb.Append(Me.SentenciaSql)
                sb.AppendLine()
                sb.AppendLine(ag.ec(1335759705))

                Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                    cn.Open()
                    Dim trn As SqlClient.SqlTransaction = cn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    ' v is reset to -1 so that, if either command throws before v is assigned, the
                    ' Finally block sees a negative value and rolls back.
                    v = -1
                    Try
                        Using cmd As New SqlClient.SqlCommand(sb.ToString, cn, trn)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Runs in the same transaction as the script, so the script and this
                        ' statement commit or roll back together. The scalar result decides which
                        ' one happens.
                        query = String.Format(ag.ec(1335759695), ag.ec(1335758957), Me.Nombre, Me.Id)
                        Using cmd As New SqlClient.SqlCommand(query, cn, trn)
                            v = cmd.ExecuteScalar
                        End Using
                    Finally
                        ' A Nothing scalar converts to 0 and still commits. Any exception from the
                        ' commands still propagates after this block to the outer Catch, which
                        ' wraps its message.
                        If v >= 0 Then trn.Commit() Else trn.Rollback()
                        If Not cn Is Nothing Then cn.Close()
                    End Try
                End Using

            Catch ex As Exception
                Dim msg As String = ag.ec(1335792249) & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Encontrar Reporte(s) por sus propiedades
        ''' </summary>
        Public Shared Function FindBy(ByVal Reporte As CLS_Report) As CLS_Report()
            Try
                Dim param As String = String.Empty
                Dim _report() As CLS_Report = Nothing
                If Not Reporte Is Nothing Then
                    Dim r As New CLS_Report
                    If Reporte.Basico <> r.Basico Then
                        ' The first condition added uses one text and every later condition uses
                        ' another, chosen by whether param is still empty. For example, if Basico
                        ' is True and Id differs, param becomes first-text + "1" followed by
                        ' later-text + Id. Booleans become 1 or 0.
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783460) & IIf(Reporte.Basico, 1, 0), ag.ec(1335783444) & IIf(Reporte.Basico, 1, 0))
                    End If
                    If Reporte.Common_Template <> r.Common_Template Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335781368) & Reporte.Common_Template, ag.ec(1335781343) & Reporte.Common_Template)
                    End If
                    param = param & IIf(param.Trim = String.Empty, ag.ec(1335780934) & Reporte.Estatus & ag.ec(1335829454), ag.ec(1335781044) & Reporte.Estatus & ag.ec(1335829454))
                    If Reporte.Id <> r.Id Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783551) & Reporte.Id, ag.ec(1335868668) & Reporte.Id)
                    End If
                    If Reporte.Nombre.Trim.ToUpper <> r.Nombre.Trim.ToUpper Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783539) & Reporte.Nombre & ag.ec(1335829454), ag.ec(1335868651) & Reporte.Nombre & ag.ec(1335829454))
                    End If
                    If Reporte.ReporteX <> r.ReporteX Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783522) & Reporte.ReporteX, ag.ec(1335783504) & Reporte.ReporteX)
                    End If
                    If Reporte.StoredProc.Trim.ToUpper <> r.StoredProc.Trim.ToUpper Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783609) & Reporte.StoredProc & ag.ec(1335829454), ag.ec(1335869214) & Reporte.StoredProc & ag.ec(1335829454))
                    End If
                    ' A non-empty filter is wrapped in outer text, and an empty one is replaced by
                    ' an alternative text.
                    param = IIf(param.Trim <> String.Empty, ag.ec(1335829906) & param & ag.ec(1335759472), ag.ec(1335759448))

                    Dim dt As DataTable = SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(ag.ec(1335783588), param), CONFIG.SystemConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        ' ReDim(-1) gives a zero-length array. Each row then grows it by one, so
                        ' on the first row ReDim Preserve(0) gives length 1 and the report goes to
                        ' index 0. Every step copies the whole array.
                        ReDim _report(-1)
                        For Each dr As DataRow In dt.Rows
                            ReDim Preserve _report(_report.Length)
                            _report(_report.Length - 1) = New CLS_Report(CInt(dr(ag.ec(1335834800))))
                        Next
                        ' Returns Nothing, not an empty array, when no rows match. A Nothing
                        ' argument throws, and the exception is wrapped in the Catch block.
                        Return _report
                    End If
                Else
                    Throw New Exception(ag.ec(1335759418))
                End If
                Return Nothing
            Catch ex As Exception
                Dim msg As String = String.Format(ag.ec(1335792204), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same filter as FindBy but runs it through SqlHelper with a different prefix,
        ''' concatenated instead of formatted. Each result gets only Id and the trimmed Nombre
        ''' copied from its row, without the id constructor.
        ''' </summary>
        Public Shared Function SimpleHelp_findBy(ByVal Report As CLS_Report) As CLS_Report()
            Try
                Dim param As String = String.Empty
                Dim _report() As CLS_Report = Nothing
                If Not Report Is Nothing Then
                    Dim r As New CLS_Report
                    If Report.Basico <> r.Basico Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783460) & IIf(Report.Basico, 1, 0), ag.ec(1335783444) & IIf(Report.Basico, 1, 0))
                    End If
                    If Report.Common_Template <> r.Common_Template Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335781368) & Report.Common_Template, ag.ec(1335781343) & Report.Common_Template)
                    End If
                    param = param & IIf(param.Trim = String.Empty, ag.ec(1335780934) & Report.Estatus & ag.ec(1335829454), ag.ec(1335781044) & Report.Estatus & ag.ec(1335829454))
                    If Report.Id <> r.Id Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783551) & Report.Id, ag.ec(1335868668) & Report.Id)
                    End If
                    If Report.Nombre.Trim.ToUpper <> r.Nombre.Trim.ToUpper Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783539) & Report.Nombre & ag.ec(1335829454), ag.ec(1335868651) & Report.Nombre & ag.ec(1335829454))
                    End If
                    If Report.ReporteX <> r.ReporteX Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783522) & Report.ReporteX, ag.ec(1335783504) & Report.ReporteX)
                    End If
                    If Report.StoredProc.Trim.ToUpper <> r.StoredProc.Trim.ToUpper Then
                        param = param & IIf(param.Trim = String.Empty, ag.ec(1335783609) & Report.StoredProc & ag.ec(1335829454), ag.ec(1335869214) & Report.StoredProc & ag.ec(1335829454))
                    End If
                    param = IIf(param.Trim <> String.Empty, ag.ec(1335829906) & param & ag.ec(1335759472), ag.ec(1335759448))

                    Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ag.ec(1335783623) & param, CONFIG.SystemConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        ReDim _report(-1)
                        For Each dr As DataRow In dt.Rows
                            ReDim Preserve _report(_report.Length)
                            _report(_report.Length - 1) = New CLS_Report
                            _report(_report.Length - 1).Id = dr(ag.ec(1335834800))
                            _report(_report.Length - 1).Nombre = dr(ag.ec(1335834791)).ToString.Trim
                        Next
                        Return _report
                    End If
                Else
                    ' Unlike FindBy, a Nothing argument is only logged, and the method falls
                    ' through to return Nothing.
                    Console.WriteLine(ag.ec(1335759418))
                End If
                Return Nothing
            Catch ex As Exception
                ' Errors are logged and not rethrown. The function ends without a Return, so
                ' callers get Nothing for a failure as well as for no matches.
                Console.WriteLine(ag.ec(1335759550) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the generated procedure name on success and an empty string on any failure.
        ''' Failures are shown in a message box instead of being thrown. No transaction is used, so
        ''' there is no rollback.
        ''' </summary>
        Public Shared Function CreateStoredProcedure(ByVal ReportName As String, ByVal ReportQuery As String) As String
            Dim result As String = String.Empty
            Try
                ' The name is built from the prefix, the trimmed and upper-cased report name, a
                ' separator, and the current user's gUsuario.Iniciales, so each user gets a
                ' separate procedure for the same report. A Nothing ReportName throws here and
                ' ends in the message box.
                Dim SP_Name As String = ag.ec(1335758957) & ReportName.Trim.ToUpper & ag.ec(1335773046) & gUsuario.Iniciales

                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ag.ec(1335759494) & SP_Name & ag.ec(1335760185) & ag.ec(1335760129), CONFIG.SystemConnectionString)
                Dim headerStm As String
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Rows returned by the existence lookup select the first header text, and no
                    ' rows select the second. Both wrap the same SP_Name.
                    headerStm = ag.ec(1335760228) & SP_Name & ag.ec(1335773423)
                Else
                    headerStm = ag.ec(1335760198) & SP_Name & ag.ec(1335773423)
                End If
                ' One concatenated script holds Now (formatted by the current culture), the header
                ' and ReportQuery exactly as passed in.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(ag.ec(1335774065) & ag.ec(1335774024) & Now & ag.ec(1335854156) & ag.ec(1335760295) & ag.ec(1335760381) & ag.ec(1335773749) & headerStm & ag.ec(1335773783) & _
                                                              ag.ec(1335773772) & ReportQuery & ag.ec(1335854156) & ag.ec(1335854156) & ag.ec(1335760340), CONFIG.SystemConnectionString)
                result = SP_Name
            Catch ex As Exception
                MessageBox.Show(ag.ec(1335760328) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message, ag.ec(1335846782), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Runs one fixed query and returns its table. Failures are logged and the same exception
        ''' object is thrown again, so callers must handle it.
        ''' </summary>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Dim result As DataTable = Nothing
            Try
                result = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ag.ec(1335792303), CONFIG.SystemConnectionString)
            Catch ex As Exception
                Console.WriteLine(ag.ec(1335792365) & ex.Message)
                Throw ex
            End Try
            Return result
        End Function

#End Region

    End Class

End Namespace
