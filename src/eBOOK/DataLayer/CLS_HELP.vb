Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Namespace eBook.DataLayer
''' <summary>
''' Data-access class over the TAB_EST catalogue: each help entry names a table in the NALCPS schema
''' plus up to six columns (Field1 to Field6), and most methods here turn that metadata into a
''' dynamic SELECT run through SqlHelper on the inherited ConnectionString.
''' </summary>
Public Class CLS_HELP
    Inherits CLS_TAB_EST
    ''' <summary>
    ''' Passes the id straight to the inherited GetTab_Est lookup and returns its result unchanged.
    ''' </summary>
    Public Function GetHelp(ByVal Id As Integer) As CLS_TabEstInfo
        Return GetTab_Est(Id)
    End Function
    ''' <summary>
    ''' Resolves a help name to its id through the inherited GetTab_Est_ lookup.
    ''' </summary>
    Public Function GetHelpId(ByVal HelpName As String) As Integer
        Return GetTab_Est_(HelpName)
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row of the help table has Field1 equal to sOption, after
    ''' any template filter; zero matches and duplicate matches both give False. A Nothing Help
    ''' throws instead of returning False.
    ''' </summary>
    Public Function ChkifExistsinHelp(ByVal Help As CLS_TabEstInfo, ByVal sOption As String) As Boolean
        If ((Not Help Is Nothing)) Then
            With Help
                Dim sFilter As String = String.Empty
                ' A FilterId above zero loads the template filter, and its FilterSelection text is
                ' ANDed into the WHERE clause; with no filter sFilter stays empty and nothing is
                ' appended.
                If (Not Help Is Nothing) AndAlso (Help.FilterId > 0) Then
                    Dim oTemplateFilter As New DataLayer.InternalBooks.CLS_TemplateFilters(Help.FilterId)
                    If Not oTemplateFilter Is Nothing Then
                        sFilter = oTemplateFilter.FilterSelection
                    End If
                End If
                ' Count over a string literal counts every matching row. sOption goes through
                ' Funciones.sqlEscape, while Field1, TableName and the filter text are
                ' concatenated as they are. Example: Field1 CODE, table T, option A1 and no filter
                ' give "Select Count ('CODE') as cnt from NALCPS.T where CODE = 'A1'".
                If CInt(SqlHelper.ExecuteScalar("Select Count ('" & .Field1 & "') as cnt from NALCPS." & .TableName & _
                                           "  where  " & .Field1 & " = '" & Funciones.sqlEscape(sOption) & "' " & IIf(sFilter.Trim <> String.Empty, "and " & sFilter, String.Empty) & " ", ConnectionString)) = 1 Then
                    Return True
                Else
                    Return False
                End If
            End With
        Else
            Throw New Exception("No se asignó información del tabulado")
        End If
    End Function
    ''' <summary>
    ''' Returns the distinct rows of the configured columns, ordered by Field1, narrowed by an
    ''' optional caller-supplied SQL condition. Returns Nothing when all six fields are empty.
    ''' </summary>
    Public Function GetHelpTable(ByVal HelpInfo As CLS_TabEstInfo, ByVal sFilter As String) As DataTable
        Dim oHelpTable As DataTable = Nothing
        Try
            If Not HelpInfo Is Nothing Then
                With HelpInfo
                    ' Non-empty fields are joined in order with commas and gaps are skipped, so
                    ' Field1 CODE with Field3 DESC gives "CODE,DESC".
                    Dim strFields As String = String.Empty
                    If Not String.IsNullOrEmpty(.Field1) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field1, "," & .Field1)
                    End If
                    If Not String.IsNullOrEmpty(.Field2) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field2, "," & .Field2)
                    End If
                    If Not String.IsNullOrEmpty(.Field3) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field3, "," & .Field3)
                    End If
                    If Not String.IsNullOrEmpty(.Field4) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field4, "," & .Field4)
                    End If
                    If Not String.IsNullOrEmpty(.Field5) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field5, "," & .Field5)
                    End If
                    If Not String.IsNullOrEmpty(.Field6) Then
                        strFields &= IIf(strFields.Trim = String.Empty, .Field6, "," & .Field6)
                    End If
                    If InStr(strFields.Trim.ToUpper, "DESCRIPTION", CompareMethod.Binary) <= 0 Then
                        strFields = String.Format("{0}", strFields)
                    End If
                    If strFields.Trim <> String.Empty Then
                        ' A filter is turned into "condition and " so it can sit in front of the
                        ' fixed 1=1. Example: filter "A=1" yields "WHERE A=1 and 1=1"; a Nothing
                        ' or blank filter yields "WHERE  1=1". sFilter is a ByVal copy, so the
                        ' caller's string is not changed.
                        If Not sFilter Is Nothing AndAlso sFilter.Trim <> String.Empty Then
                            sFilter += " and "
                        Else
                            sFilter = " "
                        End If
                        ' The column list is upper-cased before it is sent, so the DataTable
                        ' column names come back in upper case.
                        oHelpTable = SqlHelper.ExecuteDatatable(String.Format("Select Distinct {0} From NALCPS.{1} WHERE {2} 1=1 ORDER BY {3}", strFields.Trim.ToUpper, .TableName, sFilter, .Field1), ConnectionString)
                    Else
                    End If
                End With
            Else
                Throw New Exception("No ha seleccionado un tabulado")
            End If
        Catch ex As Exception
            Dim sMessage As String = String.Format("Error al cargar el tabulado asignado. {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
        Return oHelpTable
    End Function

    ''' <summary>
    ''' Counts the distinct Field1 values in the help table under the same optional filter rule as
    ''' GetHelpTable. When Field1 is empty, the function ends without a Return and yields the
    ''' Integer default of 0.
    ''' </summary>
    Public Function GetHelpTableLength(ByVal HelpInfo As CLS_TabEstInfo, ByVal sFilter As String) As Integer
        If Not HelpInfo Is Nothing Then
            With HelpInfo
                If Not String.IsNullOrEmpty(.Field1) Then
                    Dim strFields As String = String.Empty
                    strFields &= IIf(strFields.Trim = String.Empty, " COUNT(DISTINCT " & .Field1 & ")", " COUNT(DISTINCT " & .Field1 & ")")
                    If strFields.Trim <> String.Empty Then
                        ' As in GetHelpTable, a non-blank filter gets " and " appended so it
                        ' chains onto 1=1; otherwise the WHERE clause is just 1=1.
                        If Not sFilter Is Nothing AndAlso sFilter.Trim <> String.Empty Then
                            sFilter += " and "
                        Else
                            sFilter = " "
                        End If
                        Return CInt(SqlHelper.ExecuteScalar("Select " & strFields & " From NALCPS." & .TableName & " WHERE " & sFilter & "1=1", ConnectionString))
                    Else
                    End If
                Else

                End If
            End With
        Else
            Throw New Exception("No ha seleccionado un tabulado")
        End If
    End Function

    ''' <summary>
    ''' Runs the column list against a condition that is never true (1=0), so the DataTable has the
    ''' configured columns and no rows. Use it for column structure only. Returns Nothing when no
    ''' fields are set.
    ''' </summary>
    Public Function GetHelpTableSchema(ByVal HelpInfo As CLS_TabEstInfo) As DataTable
        Dim oHelpTable As DataTable = Nothing
        If Not HelpInfo Is Nothing Then
            With HelpInfo
                Dim strFields As String = String.Empty
                If Not String.IsNullOrEmpty(.Field1) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field1, "," & .Field1)
                End If
                If Not String.IsNullOrEmpty(.Field2) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field2, "," & .Field2)
                End If
                If Not String.IsNullOrEmpty(.Field3) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field3, "," & .Field3)
                End If
                If Not String.IsNullOrEmpty(.Field4) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field4, "," & .Field4)
                End If
                If Not String.IsNullOrEmpty(.Field5) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field5, "," & .Field5)
                End If
                If Not String.IsNullOrEmpty(.Field6) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field6, "," & .Field6)
                End If
                If strFields.Trim <> String.Empty Then
                    Dim strFilter As String = " 1=0 "
                    oHelpTable = SqlHelper.ExecuteDatatable("Select " & strFields & " From NALCPS." & .TableName & " WHERE " & strFilter, ConnectionString)
                Else
                End If
            End With
        Else
            Throw New Exception("No se asignó información del tabulado")
        End If
        Return oHelpTable
    End Function
    ''' <summary>
    ''' Despite the name, no row limit is applied: this returns every distinct row of the configured
    ''' columns, ordered by Field1. Unlike GetHelpTable, it takes no filter and leaves the column
    ''' case unchanged.
    ''' </summary>
    Public Function GetTop10HelpTable(ByVal HelpInfo As CLS_TabEstInfo) As DataTable
        Dim oHelpTable As DataTable = Nothing
        If Not HelpInfo Is Nothing Then
            With HelpInfo
                Dim strFields As String = String.Empty
                If Not String.IsNullOrEmpty(.Field1) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field1, "," & .Field1)
                End If
                If Not String.IsNullOrEmpty(.Field2) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field2, "," & .Field2)
                End If
                If Not String.IsNullOrEmpty(.Field3) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field3, "," & .Field3)
                End If
                If Not String.IsNullOrEmpty(.Field4) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field4, "," & .Field4)
                End If
                If Not String.IsNullOrEmpty(.Field5) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field5, "," & .Field5)
                End If
                If Not String.IsNullOrEmpty(.Field6) Then
                    strFields &= IIf(strFields.Trim = String.Empty, .Field6, "," & .Field6)
                End If
                If strFields.Trim <> String.Empty Then
                    Dim strFilter As String = " 1= 1 "
                    oHelpTable = SqlHelper.ExecuteDatatable("SELECT Distinct " & strFields & " From NALCPS." & .TableName & " WHERE " & strFilter & " order by " & .Field1, ConnectionString)
                Else
                End If
            End With
        Else
            Throw New Exception("Error al cargar el tabulado asignado. No ha seleccionado un tabulado")
        End If
        Return oHelpTable
    End Function
    ''' <summary>
    ''' Aliases each configured column with its matching Header value in brackets, so the DataTable
    ''' column names are the display headers. Example: Field1 CODE with Header1 Code gives "CODE as
    ''' [Code]". Rows are not made distinct and not filtered.
    ''' </summary>
    Public Function GetTop10HelpTableWithDisplayName(ByVal HelpInfo As CLS_TabEstInfo) As DataTable
        Dim oHelpTable As DataTable = Nothing
        If Not HelpInfo Is Nothing Then
            With HelpInfo
                Dim strFields As String = String.Empty
                If Not String.IsNullOrEmpty(.Field1) Then
                    ' The separator is decided before the new piece is added, so a comma appears
                    ' only between entries and never at the start.
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field1, .Header1)
                End If
                If Not String.IsNullOrEmpty(.Field2) Then
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field2, .Header2)
                End If
                If Not String.IsNullOrEmpty(.Field3) Then
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field3, .Header3)
                End If
                If Not String.IsNullOrEmpty(.Field4) Then
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field4, .Header4)
                End If
                If Not String.IsNullOrEmpty(.Field5) Then
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field5, .Header5)
                End If
                If Not String.IsNullOrEmpty(.Field6) Then
                    strFields &= IIf(strFields.Trim = String.Empty, String.Empty, ",") & String.Format("{0} as [{1}]", .Field6, .Header6)
                End If
                If strFields.Trim <> String.Empty Then
                    oHelpTable = SqlHelper.ExecuteDatatable("SELECT " & strFields & " From NALCPS." & .TableName & " order by " & .Field1, ConnectionString)
                Else
                    'Nothing to do
                End If
            End With
        Else
            Throw New Exception("Error al cargar el tabulado asignado. No ha seleccionado un tabulado")
        End If
        Return oHelpTable
    End Function

    ''' <summary>
    ''' Builds a common table expression that combines three queries with UNION ALL: master/sub
    ''' pairs from TEMPLATE_RELATIONS, template/sub pairs from TEMPLATE_QUESTION, and one row per
    ''' master with SubBookId 0. It returns all of them as MasterBookId, SubBookId.
    ''' </summary>
    Public Function GetBookRelations() As DataTable
        ' DISTINCT applies to the whole selected row, not only to the parenthesised column. UNION
        ' ALL keeps duplicates between branches, so the same pair can appear more than once.
        Dim sbInstruction As New StringBuilder("WITH BookRelations(MasterBookId,SubBookId) AS (SELECT Distinct(MasterBookId),SubBookId FROM TEMPLATE_RELATIONS ")
        sbInstruction.AppendLine()
        sbInstruction.AppendLine(" union all ")
        sbInstruction.AppendLine("SELECT Distinct(TemplateId),SubBookId FROM TEMPLATE_QUESTION question ")
        sbInstruction.AppendLine(" union all ")
        sbInstruction.AppendLine("SELECT Distinct(MasterBookId),0 FROM TEMPLATE_RELATIONS )")
        sbInstruction.AppendLine("SELECT * FROM BookRelations")
        Dim oDt As DataTable = SqlHelper.ExecuteDatatable(sbInstruction.ToString, ConnectionString)
        Return oDt
    End Function
    ''' <summary>
    ''' Runs the same three-branch union for one master book, without the CTE wrapper. MasterBookId
    ''' is an Integer formatted into the text, so only digits and a possible sign reach the SQL.
    ''' </summary>
    Public Function GetBookRelations(ByVal MasterBookId As Integer) As DataTable
        Dim sbInstruction As New StringBuilder
        sbInstruction.AppendLine(String.Format("SELECT Distinct(MasterBookId),SubBookId FROM TEMPLATE_RELATIONS where MasterBookId = {0}", MasterBookId))
        sbInstruction.AppendLine(" union all ")
        sbInstruction.AppendLine(String.Format("SELECT Distinct(TemplateId),SubBookId FROM TEMPLATE_QUESTION question where TemplateId ={0}", MasterBookId))
        sbInstruction.AppendLine(" union all ")
        sbInstruction.AppendLine(String.Format("SELECT Distinct(MasterBookId),0 FROM TEMPLATE_RELATIONS  where MasterBookId = {0}", MasterBookId))
        Dim oDt As DataTable = SqlHelper.ExecuteDatatable(sbInstruction.ToString, ConnectionString)
        Return oDt
    End Function
    ''' <summary>
    ''' Query by example over TAB_EST: a property becomes a WHERE condition only when it differs
    ''' from the same property on a freshly constructed CLS_TabEstInfo. Shadows hides any base
    ''' FindBy with the same name when the call is made through a CLS_HELP reference. Results are
    ''' ordered by id descending, and an empty match gives an empty list rather than Nothing.
    ''' </summary>
    Public Shadows Function FindBy(ByVal Help As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
        Dim instruction As String
        Dim defaultTab As CLS_TabEstInfo
        Dim oDt As DataTable
        Dim DataList As List(Of CLS_TabEstInfo) = Nothing
        If Not Help Is Nothing Then
            defaultTab = New CLS_TabEstInfo
            instruction = " 1=1"
            With Help
                If .MultipleBookId <> defaultTab.MultipleBookId Then
                    instruction &= " and BOOKID = " & .MultipleBookId
                End If
                ' String.Compare with ignoreCase True means a value that differs from the default
                ' only in letter case adds no condition. Quotes are doubled before the value is
                ' embedded.
                If String.Compare(.Field1, defaultTab.Field1, True) <> 0 Then
                    instruction &= " and Field1 = '" & Replace(.Field1, "'", "''") & "'"
                End If
                If String.Compare(.Code, defaultTab.Code, True) <> 0 Then
                    instruction &= " and CODIGO = '" & Replace(.Code, "'", "''") & "'"
                End If
                If String.Compare(.Description, defaultTab.Description, True) <> 0 Then
                    instruction &= " and DESCRIPCION = '" & Replace(.Description, "'", "''") & "'"
                End If
                If String.Compare(.Header1, defaultTab.Header1, True) <> 0 Then
                    instruction &= " and TAB_HEADER1 = '" & Replace(.Header1, "'", "''") & "'"
                End If
                ' Status is written as '1' for Activo and '0' for any other value.
                If .Status <> defaultTab.Status Then
                    instruction &= " and TAB_STATUS = '" & IIf(.Status = CLS_TabEstInfo.eStatus.Activo, "1", "0") & "'"
                End If
                If .Id <> defaultTab.Id Then
                    instruction &= " and Id = " & .Id
                End If
                If String.Compare(.TableName, defaultTab.TableName, True) <> 0 Then
                    instruction &= " and TABLA = '" & Replace(.TableName, "'", "''") & "'"
                End If

            End With
            ' Example: a probe with only Id 5 set produces "Select * from TAB_EST WHERE  1=1 and
            ' Id = 5 order by id desc".
            instruction = " WHERE " & instruction & " order by id desc"
            oDt = SqlHelper.ExecuteDatatable("Select * from TAB_EST" & instruction, ConnectionString)
            Dim resp As New List(Of CLS_TabEstInfo)
            If Not oDt Is Nothing AndAlso oDt.Rows.Count > 0 Then
                For Each oRow As DataRow In oDt.Rows
                    ' Each row is mapped back to an entity through the inherited
                    ' GetTab_Est(DataRow) overload.
                    resp.Add(GetTab_Est(oRow))
                Next
            End If
            DataList = resp
        Else
            Throw New Exception("Error, no help for instruction")
        End If
        Return DataList
    End Function
    Public Function GetSimpleHelpTable() As DataTable

        ' Returns every catalogue entry as just its id and description, under the column names
        ' help_id and PlantillasCOnsorcio that callers bind to.
        Return SqlHelper.ExecuteDatatable("SELECT Id as help_id, DESCRIPCION as PlantillasCOnsorcio FROM TAB_EST", ConnectionString)
    End Function
    ''' <summary>
    ''' Returns every column and every row of the configured help table, ordered by Field1. Only
    ''' TableName and Field1 are used, and the other field settings are ignored.
    ''' </summary>
    Public Function GetAllHelpTable(ByVal HelpInfo As CLS_TabEstInfo) As DataTable
        Dim oHelpTable As DataTable = Nothing
        If Not HelpInfo Is Nothing Then
            With HelpInfo
                Dim strFilter As String = " 1= 1 "
                oHelpTable = SqlHelper.ExecuteDatatable("Select * From NALCPS." & .TableName & " WHERE " & strFilter & " order by " & .Field1, ConnectionString)
            End With
        Else
            Throw New Exception("Error al cargar el tabulado asignado. No ha seleccionado un tabulado")
        End If
        Return oHelpTable
    End Function
End Class
End Namespace
