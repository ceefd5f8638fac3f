Imports System
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows.Forms


Namespace eBOOK.DataLayer
''' <summary>
''' Report-configuration data access built on the base report DAL: it overrides Insert and FindBy,
''' and adds methods that generate a report's stored procedure from its question rows and SQL text.
''' </summary>
Public Class CLS_Conf_ReportesDAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_BaseConf_ReportesDAL

    Public Const SPBaseName As String = "usp_RPT_"

    ''' <summary>
    ''' Returns True or throws; it never returns False. A name that is blank after trimming raises
    ''' the name-required message. A name for which the escaped existence query returns exactly 1
    ''' raises the duplicate-name message, using the trimmed name. A Name of Nothing fails at Trim.
    ''' </summary>
    Private Function CheckReport(ByVal s As CLS_ReportInfo) As Boolean
        If s.Name.Trim = String.Empty Then Throw New Exception(My.Resources.ValidaDato_ReporteNombre)
        If CInt(SqlHelper.ExecuteScalar(String.Format(My.Resources.SQLExistsNombre_ReportesB, PROCNASA.Funciones.sqlEscape(s.Name)), ConnectionString)) = 1 Then Throw New Exception(String.Format(My.Resources.ValidaDato_ReporteExisteNombre, s.Name.Trim))
        Return True
    End Function

    ''' <summary>
    ''' Formats the clear-questions SQL with the report Id and returns its scalar result as Integer.
    ''' Any failure is rethrown as a plain Exception that carries only the original message, so
    ''' callers lose the original type and stack.
    ''' </summary>
    Public Function ClearQuestions(ByVal ReportInfo As CLS_ReportInfo) As Integer
        Try
            Return CInt(SqlHelper.ExecuteScalar(String.Format(My.Resources.SQL_Clear_Questions, ReportInfo.Id), ConnectionString))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The base Insert runs only after CheckReport passes, so a blank or duplicate name raises
    ''' before anything is written.
    ''' </summary>
    Public Overrides Function Insert(ByVal ReportInfo As CLS_ReportInfo) As Integer
        Dim result As Integer
        If (CheckReport(ReportInfo)) Then
            result = MyBase.Insert(ReportInfo)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds and runs a create-or-alter script for the report's stored procedure. It loads the
    ''' question rows, turns them into a parameter list, picks alter or create, runs the script and
    ''' then an existence check in one transaction, and finally records the procedure name on
    ''' ReportInfo.
    ''' </summary>
    Public Function UpdateBaseStoredProcedure(ByVal ReportInfo As CLS_ReportInfo) As Boolean
        Dim Result As Boolean
        Dim sqlStatement As String
        Dim sQuestionParam As StringBuilder
        Dim drr As DataRow

        sqlStatement = String.Format(My.Resources.Get_Report_Questions, ReportInfo.Id)

        Dim dtQ As DataTable = SqlHelper.ExecuteDatatable(sqlStatement, ConnectionString)
        sQuestionParam = New StringBuilder

        If Not dtQ Is Nothing AndAlso dtQ.Rows.Count > 0 Then
            ' A row's trimmed, upper-cased type value picks its parameter template. Rows whose
            ' type is blank or matches none of the four labels add nothing.
            For Each drr In dtQ.Rows
                If drr(My.Resources.TypeField).ToString.Trim <> String.Empty Then
                    Select Case drr(My.Resources.TypeField).ToString.Trim.ToUpper
                        ' Each template gets the separator as argument 0 and the trimmed question
                        ' name as argument 1. The separator is passed only when the builder
                        ' already holds non-blank text. For check-box questions A then B, the
                        ' calls are (empty, A) and then (separator, B), so the list never starts
                        ' with a separator.
                        Case My.Resources.CheckBoxLabel
                            'Check
                            sQuestionParam.AppendFormat(My.Resources.ParameterLabel, IIf(sQuestionParam.ToString.Trim <> String.Empty, My.Resources.Separator, String.Empty), drr(My.Resources.NameField).ToString.Trim)
                        Case My.Resources.DropListLabel
                            'DropList
                            sQuestionParam.AppendFormat(My.Resources.ParameterDL, IIf(sQuestionParam.ToString.Trim <> String.Empty, My.Resources.Separator, String.Empty), drr(My.Resources.NameField).ToString.Trim)
                        Case My.Resources.TextLabel
                            'text
                            sQuestionParam.AppendFormat(My.Resources.ParameterT, IIf(sQuestionParam.ToString.Trim <> String.Empty, My.Resources.Separator, String.Empty), drr(My.Resources.NameField).ToString.Trim)
                        Case My.Resources.DateLabel
                            'Date
                            sQuestionParam.AppendFormat(My.Resources.ParameterD, IIf(sQuestionParam.ToString.Trim <> String.Empty, My.Resources.Separator, String.Empty), drr(My.Resources.NameField).ToString.Trim)
                    End Select
                End If
            Next

        End If

        ' The existence query uses the escaped, trimmed, upper-cased report name. A count of
        ' exactly 1 selects the alter header, and any other count selects the create header.
        sqlStatement = My.Resources.SQLExistFormat & PROCNASA.Funciones.sqlEscape(ReportInfo.Name.Trim.ToUpper) & My.Resources.SQLTypeProcedure
        Dim count As Integer = CInt(SqlHelper.ExecuteScalar(sqlStatement, ConnectionString))
        Dim sAlter As String = String.Empty
        If count = 1 Then
            sAlter = String.Format(My.Resources.AlterCreate, My.Resources.SPFormatName, ReportInfo.Name.Trim.ToUpper)
        Else
            sAlter = String.Format(My.Resources.CreateProcedureFormat, My.Resources.SPFormatName, ReportInfo.Name.Trim.ToUpper)
        End If

        ' The script is assembled in a fixed order: the use statement, a header comment stamped
        ' with the current time, the grant, the ANSI setting, the alter or create header, and the
        ' parameter list if any question produced text. After these come the begin statement, the
        ' resource SQL line, the report's own SQL text and the end statement.
        Dim sbSPDefinition As New StringBuilder(My.Resources.UseLorvavexReportes)
        sbSPDefinition.AppendLine()
        sbSPDefinition.AppendLine(String.Format(My.Resources.SPDefinitionFormatComment, Now))
        sbSPDefinition.AppendLine(My.Resources.PermissionsGrant)
        sbSPDefinition.AppendLine(My.Resources.SetAnsiNull)
        sbSPDefinition.AppendLine(sAlter)
        If (sQuestionParam.ToString.Trim <> String.Empty) Then
            sbSPDefinition.AppendLine(sQuestionParam.ToString)
        End If
        sbSPDefinition.AppendLine(My.Resources.BeginStatement)
        sbSPDefinition.AppendLine(My.Resources.SqlStatement)
        sbSPDefinition.Append(ReportInfo.SQLStatement)
        sbSPDefinition.AppendLine()
        sbSPDefinition.AppendLine(My.Resources.EndStatement)

        Dim sqlcnx As SqlClient.SqlConnection
        Dim sqlts As SqlClient.SqlTransaction

        ' When SqlHelper.CHKConnections is set, the connection and transaction come from the
        ' helper, and this method neither commits nor closes them. Otherwise it opens its own
        ' connection with a ReadCommitted transaction and owns both.
        If (SqlHelper.CHKConnections IsNot Nothing) Then
            Dim sqlcns As Tuple(Of SqlConnection, SqlTransaction) = SqlHelper.GetCHKConnections(ConnectionString)
            sqlcnx = sqlcns.Item1
            sqlts = sqlcns.Item2
        Else
            sqlcnx = New SqlClient.SqlConnection(ConnectionString)
            sqlcnx.Open()
            sqlts = sqlcnx.BeginTransaction(IsolationLevel.ReadCommitted)
        End If
        ' count acts as a completion marker. It stays -1 if the definition or existence command
        ' throws, so Finally rolls back. Once the existence scalar has been read, count is at
        ' least 0 and Finally commits.
        count = -1
        Try
            Using cmdDef As New SqlClient.SqlCommand(sbSPDefinition.ToString, sqlcnx, sqlts)
                cmdDef.ExecuteNonQuery()
            End Using

            sqlStatement = String.Format(My.Resources.SQLExistLanguage, My.Resources.SPFormatName, PROCNASA.Funciones.sqlEscape(ReportInfo.Name), ReportInfo.Id)
            Using cmdExists As New SqlClient.SqlCommand(sqlStatement, sqlcnx, sqlts)
                count = CInt(cmdExists.ExecuteScalar)
                ' The method returns True only when the check returns exactly 1. A result of 0
                ' still commits, because count >= 0, but the method returns False.
                Result = count = 1
            End Using

            ' StoredProcedure is set from the same name resource and upper-cased name used in the
            ' script. This happens before the commit in Finally runs.
            ReportInfo.StoredProcedure = String.Format(My.Resources.SPFormat, My.Resources.SPFormatName, ReportInfo.Name.Trim.ToUpper)
        Finally
            ' Commit or rollback and Close apply only to the connection this method opened itself.
            If SqlHelper.CHKConnections Is Nothing Then
                If count >= 0 Then
                    sqlts.Commit()
                Else
                    sqlts.Rollback()
                End If

                If sqlcnx IsNot Nothing Then
                    sqlcnx.Close()
                End If
            End If
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Builds a filter from each field whose value differs from a freshly constructed
    ''' CLS_ReportInfo. Default-valued fields add no clause. Rows are mapped through GetReport. A
    ''' Nothing argument throws, and no matches yields an empty list, not Nothing.
    ''' </summary>
    Public Overrides Function FindBy(ByVal ReportInfo As CLS_ReportInfo) As System.Collections.Generic.List(Of CLS_ReportInfo)
        Dim result As List(Of CLS_ReportInfo) = Nothing
        If (ReportInfo IsNot Nothing) Then
            Dim swhere As String = My.Resources.SQLFindBy

            Dim referencerepo As New CLS_ReportInfo
            If ReportInfo.Id <> referencerepo.Id Then
                swhere += My.Resources.BySpace & CType(ReportInfo.Id, String)
            End If
            If ReportInfo.Name <> referencerepo.Name Then
                swhere += My.Resources.ByCommillas & PROCNASA.Funciones.sqlEscape(ReportInfo.Name) & My.Resources.AndClause
            End If
            ' Description is compared case-insensitively, so a value that differs from the default
            ' only in letter case adds no clause.
            If String.Compare(ReportInfo.Description, referencerepo.Description, True) <> 0 Then
                swhere += My.Resources.ByDescripcion & PROCNASA.Funciones.sqlEscape(ReportInfo.Description) & My.Resources.AndClause
            End If
            If ReportInfo.ReportType <> referencerepo.ReportType Then
                swhere += My.Resources.ByReportType & PROCNASA.Funciones.sqlEscape(CType(ReportInfo.ReportType, String)) & My.Resources.AndClause
            End If
            If ReportInfo.ReporteX <> referencerepo.ReporteX Then
                ' ReporteX is negated with unary minus before it is concatenated into the filter.
                swhere += My.Resources.ByReporteX & -ReportInfo.ReporteX
            End If
            ' StoredProcedure is compared after Trim and ToUpper, so differences only in case or
            ' surrounding spaces add no clause.
            If (ReportInfo.StoredProcedure.Trim.ToUpper <> referencerepo.StoredProcedure.Trim.ToUpper) Then
                swhere += My.Resources.ByProcedimiento & PROCNASA.Funciones.sqlEscape(ReportInfo.StoredProcedure) & My.Resources.AndClause
            End If
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.SQLWhereReporte, swhere), ConnectionString)
            result = New System.Collections.Generic.List(Of CLS_ReportInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each drr As DataRow In dt.Rows
                    result.Add(GetReport(drr))
                Next
            End If
        Else
            Throw New Exception(My.Resources.CriterioVacio_Find)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A lighter lookup than FindBy that returns only Id and Name. It never throws: a Nothing
    ''' argument or any exception is written to the console, and the method returns Nothing. It also
    ''' returns Nothing when no rows match, not an empty array.
    ''' </summary>
    Public Function SimpleHelp_findBy(ByVal Report As CLS_ReportInfo) As CLS_ReportInfo()
        Dim dt As DataTable
        Dim result As CLS_ReportInfo() = Nothing
        Dim swhere As String = String.Empty

        Try
            If (Report IsNot Nothing) Then
                Dim referenceProvider As New CLS_ReportInfo
                If Report.Id <> referenceProvider.Id Then
                    ' For Id, Name, ReporteX and StoredProcedure, the first clause added uses a
                    ' different resource prefix from later ones. Description and ReportType always
                    ' use the same prefix, whatever their position.
                    If swhere = String.Empty Then
                        swhere += My.Resources.ByIdReportesw & CType(Report.Id, String)
                    Else
                        swhere += My.Resources.BySpace & CType(Report.Id, String)
                    End If

                End If

                If Report.Name <> referenceProvider.Name Then
                    If swhere = String.Empty Then
                        swhere += My.Resources.ByReporte & PROCNASA.Funciones.sqlEscape(Report.Name) & My.Resources.AndClause
                    Else
                        swhere += My.Resources.ByCommillas & PROCNASA.Funciones.sqlEscape(Report.Name) & My.Resources.AndClause
                    End If
                End If

                If String.Compare(Report.Description, referenceProvider.Description, True) <> 0 Then
                    swhere += My.Resources.ByDescripcion & PROCNASA.Funciones.sqlEscape(Report.Description) & My.Resources.AndClause
                End If

                If Report.ReportType <> referenceProvider.ReportType Then
                    swhere += My.Resources.ByReportType & PROCNASA.Funciones.sqlEscape(CType(Report.ReportType, String)) & My.Resources.AndClause
                End If

                If Report.ReporteX <> referenceProvider.ReporteX Then
                    If (swhere = String.Empty) Then
                        swhere += My.Resources.ByReporteXw & -Report.ReporteX
                    Else
                        swhere += My.Resources.ByReporteX & -Report.ReporteX
                    End If

                End If

                If Report.StoredProcedure <> referenceProvider.StoredProcedure Then
                    If swhere = String.Empty Then
                        swhere += My.Resources.ByReporteStored & PROCNASA.Funciones.sqlEscape(Report.StoredProcedure) & My.Resources.AndClause
                    Else
                        swhere += My.Resources.ByProcedimiento & PROCNASA.Funciones.sqlEscape(Report.StoredProcedure) & My.Resources.AndClause
                    End If
                End If

                ' When criteria exist, they are wrapped with the where-and prefix and the order-by
                ' suffix. With no criteria, the no-criteria resource is used as the whole tail of
                ' the query.
                If swhere <> String.Empty Then
                    swhere = My.Resources.SQLWhereAnd & swhere & My.Resources.OrderByClause
                Else
                    swhere = My.Resources.SQLWhereSinCriterio
                End If

                dt = SqlHelper.ExecuteDatatable(My.Resources.SQLSimpleFindBy & swhere, ConnectionString)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim drr As DataRow
                    Dim reports As CLS_ReportInfo() = New CLS_ReportInfo() {}
                    For Each drr In dt.Rows
                        ' The array grows by one slot per row. With three rows its length goes 1,
                        ' 2, 3, and each new slot at Length - 1 receives a new report holding that
                        ' row's Id and trimmed Name.
                        ReDim Preserve reports(reports.Length)
                        reports(reports.Length - 1) = New CLS_ReportInfo
                        reports(reports.Length - 1).Id = CInt(drr(My.Resources.IDLabel))
                        reports(reports.Length - 1).Name = drr(My.Resources.NameLabel).ToString.Trim
                    Next
                    result = reports
                End If
            Else
                Console.WriteLine(My.Resources.CriterioVacio_Find)
            End If
        Catch ex As Exception
            ' The logged text includes ex.TargetSite.Name, which is the method where the exception
            ' was raised.
            Console.WriteLine(My.Resources.SWFindBy & ex.TargetSite.Name & My.Resources.MSGException & ex.Message)
        End Try
        Return (result)
    End Function


    ''' <summary>
    ''' The procedure name is the name resource, then the trimmed upper-cased report name, then a
    ''' resource, then the current user's initials from PROCNASA.GLOBAL.gUsuario. On success it
    ''' returns that name. On failure it shows an error MessageBox and returns an empty string, so
    ''' callers must check for empty.
    ''' </summary>
    Public Function CreateStoredProcedure(ByVal ReportName As String, ByVal ReportQuery As String) As String
        Dim result As String = String.Empty
        Try
            Dim SPName = My.Resources.SPFormatName & ReportName.Trim.ToUpper & My.Resources.IniciaProgramador & PROCNASA.[GLOBAL].gUsuario.Iniciales

            'Validar si existe el Stored Procedure
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(My.Resources.ListlabelTypeNameExistsSP & PROCNASA.Funciones.sqlEscape(SPName) & My.Resources.SQLProcedureTypeFilter & My.Resources.SQLOrderObjNam,
                                                                          ConnectionString)

            Dim sAlterCreate As String
            ' Any returned row means the procedure already exists, which selects the alter header.
            ' No rows selects create.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                sAlterCreate = My.Resources.AlterLabel & SPName & My.Resources.StarProcede
            Else
                sAlterCreate = My.Resources.CreateLabel & SPName & My.Resources.StarProcede
            End If

            ' The whole script runs as one non-query with no explicit transaction. Now is
            ' concatenated as text, so its format follows the current culture.
            SqlHelper.ExecuteNonQuery(My.Resources.SqlUsePermissions & My.Resources.SQL_Header_create_aSP2 &
                                      Now & My.Resources.LineBreak & My.Resources.SQL_Header_create_bSP2 &
                                      My.Resources.SQL_Header_GrantSP2 & My.Resources.SetAnsiNullSP2 & sAlterCreate &
                                      My.Resources.SQL_Header_AsSP2 & My.Resources.SQL_Header_BeginSP2 &
                                      ReportQuery & My.Resources.LineBreak & My.Resources.LineBreak & My.Resources.SQL_Header_create_cSP2,
                                      ConnectionString)
            result = SPName
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(My.Resources.ExceptionMessage & ex.TargetSite.Name & My.Resources.MSGException & ex.Message, My.Resources.Messgeannotation, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Runs the advanced-find resource query and returns the helper's DataTable as is.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
        Return SqlHelper.ExecuteDatatable(My.Resources.SQLFindAdvanced, ConnectionString)
    End Function

    ''' <summary>
    ''' Formats the attachment-delete SQL with the report id and returns the scalar as Integer.
    ''' Failures are rewrapped with the message only, as in ClearQuestions.
    ''' </summary>
    Public Function CleanReportFileAttach(ByVal IdReport As Integer) As Integer
        Try
            Return CInt(SqlHelper.ExecuteScalar(String.Format(My.Resources.DeleteReportJasper, IdReport), ConnectionString))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The parameters are ByVal and are reassigned at once, so their incoming values are ignored
    ''' and the caller's variables are not changed. Only the returned DataSet carries the result.
    ''' </summary>
    Public Function LoadRelationships(ByVal dsTabEst As DataSet, ByVal dtTabEstNum As DataTable, ByVal dtTabEstDat As DataTable, ByVal dtTabEstCve As DataTable) As DataSet
        Try
            dsTabEst = New DataSet(My.Resources.BuscaAvanzGenerica2)
            dtTabEstNum = New DataTable(My.Resources.BuscaAvanzGenerica6)
            dtTabEstDat = New DataTable(My.Resources.BuscaAvanzGenerica1)
            dtTabEstCve = New DataTable(My.Resources.BuscaAvanzGenerica9)
            ' The named tables built just above are replaced by the query results, so the tables
            ' in the DataSet carry whatever names the helper gives them. They are added in the
            ' order Num, Dat, Cve, at indexes 0, 1 and 2.
            dtTabEstNum = SqlHelper.ExecuteDatatable(My.Resources.BuscaAvanzGenerica4, ConnectionString)
            dsTabEst.Tables.Add(dtTabEstNum)
            dtTabEstDat = SqlHelper.ExecuteDatatable(My.Resources.BuscaAvanzGenerica5, ConnectionString)
            dsTabEst.Tables.Add(dtTabEstDat)
            dtTabEstCve = SqlHelper.ExecuteDatatable(My.Resources.BuscaAvanzGenerica3, ConnectionString)
            dsTabEst.Tables.Add(dtTabEstCve)
            Return (dsTabEst)
        Catch ex As Exception
            ' Throw ex rethrows the same exception object, but its stack trace restarts at this
            ' line.
            Throw ex
        End Try
    End Function

End Class
End Namespace
