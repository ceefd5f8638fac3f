Imports Oracle.ManagedDataAccess.Client
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBOOK.DataLayer
''' <summary>
''' Maps rows of TRP_REPORTS_QUESTIONS to and from CLS_ReportQuestionInfo objects. Each method
''' builds its SQL as text and runs it against ConnectionString.
''' </summary>
Public Class CLS_ReportQuestionDAL

    ''' <summary>
    ''' ConnectionString is copied only when [GLOBAL].CONFIG exists and its SystemConnectionString
    ''' is non-empty. Otherwise it stays Nothing, and the caller must set it before calling any
    ''' query method.
    ''' </summary>
    Public Sub New()
        If Not [GLOBAL].CONFIG Is Nothing Then
            If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every query method in the class hands this value to the data helper, so it must be set
    ''' before the first call.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' An Id of zero or less skips the query and returns Nothing. A positive Id with no matching
    ''' PROMPT_INDEX throws instead. When rows match, only the first one is mapped, through the
    ''' DataRow overload.
    ''' </summary>
    Public Function GetVariable(Id As Integer) As CLS_ReportQuestionInfo
        Dim t As DataTable
        Dim vr As CLS_ReportQuestionInfo = Nothing
        If Id > 0 Then
            ' Id is an Integer, so the concatenation adds only digits to the statement.
            t = SqlHelper.ExecuteDatatable("SELECT * FROM TRP_REPORTS_QUESTIONS WHERE PROMPT_INDEX = " & Id, Me.ConnectionString)
            If Not t Is Nothing AndAlso t.Rows.Count > 0 Then
                vr = GetVariable(t.Rows(0))
            Else
                Throw New Exception("No variables for the session")
            End If
        End If
        Return vr
    End Function
    ''' <summary>
    ''' The column-to-property pairing is LABEL to FieldName, PANEL_ID to CompareOperator,
    ''' FIELD_ORDER to HelpId and FIELD_NAME to FilterName. Insert, Update and FindBy use the same
    ''' pairing, so a change here must be mirrored there. Text columns go through ToString.Trim, so
    ''' a DBNull becomes an empty string. Numeric and boolean columns are set only when not DBNull,
    ''' so a null column leaves the property at its default.
    ''' </summary>
    Public Function GetVariable(Row As DataRow) As CLS_ReportQuestionInfo
        Dim vr As New CLS_ReportQuestionInfo
        With vr
            .FieldName = Row("LABEL").ToString.Trim
            .CompareOperator = Row("PANEL_ID").ToString.Trim
            .FilterPrompt = Row("FILTER_PROMPT").ToString.Trim
            .DefaultValue = Row("DEFAULT_VALUE").ToString.Trim
            If Not IsDBNull(Row("PROMPT_INDEX")) Then .Id = CInt(Row("PROMPT_INDEX"))
            If Not IsDBNull(Row("REPORT_ID")) Then .ReportId = CInt(Row("REPORT_ID"))
            If Not IsDBNull(Row("FIELD_ORDER")) Then .HelpId = CInt(Row("FIELD_ORDER"))
            ' These three columns are assigned from the raw column value, with no DBNull check and
            ' no trimming, unlike the text columns above.
            .FieldTable = Row("FIELD_TABLE")
            .FieldType = Row("FIELD_TYPE")
            .FilterName = Row("FIELD_NAME")
            If Not IsDBNull(Row("ReadOnly")) Then .SoloLectura = CBool(Row("ReadOnly"))
            If Not IsDBNull(Row("OBLIGATORY")) Then .Obligatorio = CBool(Row("OBLIGATORY"))
            If Not IsDBNull(Row("ENVIRONMENT_VARIABLE")) Then .EnvironmentVariable = CInt(Row("ENVIRONMENT_VARIABLE"))
            .FiltroPadre = Row("FILTRO_PADRE").ToString.Trim
            If Not IsDBNull(Row("MULTIPLE")) Then .AyudaMultiple = CBool(Row("MULTIPLE"))
        End With
        Return vr
    End Function
    ''' <summary>
    ''' Runs the insert and SELECT SCOPE_IDENTITY() as one batch, and returns the new row's identity
    ''' as an Integer. Text properties are escaped with Funciones.sqlEscape and quoted. Integers are
    ''' concatenated as they are. Booleans become 1 or 0 through IIf, and LISTCOLUMN is always
    ''' written as null. For example, Obligatorio True, SoloLectura False and AyudaMultiple True
    ''' write OBLIGATORY 1, ReadOnly 0 and MULTIPLE 1.
    ''' </summary>
    Public Function Insert(ByVal ReportQuestionInfo As CLS_ReportQuestionInfo) As Integer
        Return CInt(SqlHelper.ExecuteScalar("Insert into TRP_REPORTS_QUESTIONS ( 
                                            FIELD_NAME, 
                                            FILTER_PROMPT, 
                                            FIELD_TYPE, 
                                            FIELD_TABLE, 
                                            LABEL,
                                            PANEL_ID,
                                            DEFAULT_VALUE, 
                                            REPORT_ID, 
                                            FIELD_ORDER, 
                                            ENVIRONMENT_VARIABLE, 
                                            OBLIGATORY, 
                                            ReadOnly, 
                                            FILTRO_PADRE, 
                                            MULTIPLE, 
                                            LISTCOLUMN
                                        ) values ('" & Funciones.sqlEscape(ReportQuestionInfo.FilterName) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.FilterPrompt) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.FieldType) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.FieldTable) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.FieldName) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.CompareOperator) & "', " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.DefaultValue) & "', " &
                       ReportQuestionInfo.ReportId & ", " &
                       ReportQuestionInfo.HelpId & ", " &
                       ReportQuestionInfo.EnvironmentVariable & ", " &
                       IIf(ReportQuestionInfo.Obligatorio, 1, 0) & ", " &
                       IIf(ReportQuestionInfo.SoloLectura, 1, 0) & ", " &
                       "'" & Funciones.sqlEscape(ReportQuestionInfo.FiltroPadre) & "', " &
                       IIf(ReportQuestionInfo.AyudaMultiple, 1, 0) & ", " &
                       "null ); SELECT SCOPE_IDENTITY()", Me.ConnectionString))
    End Function
    Public Function Update(ByVal ReportQuestionInfo As CLS_ReportQuestionInfo) As Integer
        Return CInt(SQL.SQLDisconectedSchema.ExecuteScalar("Update TRP_REPORTS_QUESTIONS 
                                                SET 
                                                    FIELD_NAME = '" & Funciones.sqlEscape(ReportQuestionInfo.FilterName) & "', 
                                                    FILTER_PROMPT = '" & Funciones.sqlEscape(ReportQuestionInfo.FilterPrompt) & "', 
                                                    FIELD_TYPE = '" & Funciones.sqlEscape(ReportQuestionInfo.FieldType) & "', 
                                                    FIELD_TABLE = '" & Funciones.sqlEscape(ReportQuestionInfo.FieldTable) & "', 
                                                    LABEL = '" & Funciones.sqlEscape(ReportQuestionInfo.FieldName) & "', 
                                                    PANEL_ID = '" & Funciones.sqlEscape(ReportQuestionInfo.CompareOperator) & "', 
                                                    DEFAULT_VALUE = '" & Funciones.sqlEscape(ReportQuestionInfo.DefaultValue) & "', 
                                                    REPORT_ID = " & ReportQuestionInfo.ReportId & ", 
                                                    FIELD_ORDER = " & ReportQuestionInfo.HelpId & ", 
                                                    ENVIRONMENT_VARIABLE = " & ReportQuestionInfo.EnvironmentVariable & ", 
                                                    OBLIGATORY = " & IIf(ReportQuestionInfo.Obligatorio, 1, 0) & ", 
                                                    ReadOnly = " & IIf(ReportQuestionInfo.SoloLectura, 1, 0) & ", 
                                                    FILTRO_PADRE = '" & Funciones.sqlEscape(ReportQuestionInfo.FiltroPadre) & "', 
                                                    MULTIPLE = " & IIf(ReportQuestionInfo.AyudaMultiple, "1", "0") & ", 
                                                    LISTCOLUMN = null 
                                                Where PROMPT_INDEX = " & ReportQuestionInfo.Id & "; SELECT @@ROWCOUNT", Me.ConnectionString))
    End Function
    ''' <summary>
    ''' Returns the unmapped table of rows whose MULTIPLE is 0. Callers can pass each of its rows to
    ''' GetVariable(Row) to get objects.
    ''' </summary>
    Public Function GetSimpleHelpQuestionTable() As DataTable
        Return SqlHelper.ExecuteDatatable("SELECT * FROM TRP_REPORTS_QUESTIONS WHERE MULTIPLE = 0", Me.ConnectionString)

    End Function
    ''' <summary>
    ''' Returns the number of rows removed, which is 0 when no row has that PROMPT_INDEX.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Return CInt(SQL.SQLDisconectedSchema.ExecuteScalar(String.Format("DELETE FROM TRP_REPORTS_QUESTIONS Where PROMPT_INDEX = {0}; SELECT @@ROWCOUNT", Id), Me.ConnectionString))
    End Function

    ''' <summary>
    ''' Works as a query by example. Each property of Variable is compared with a freshly
    ''' constructed CLS_ReportQuestionInfo, and only the properties that differ become conditions.
    ''' The first condition starts with "where" and each later one with "and". Text properties
    ''' become prefix LIKE matches with single quotes doubled, and integers become equality tests.
    ''' For example, FieldName "Alta" and ReportId 7, with everything else at its default, give "
    ''' where LABEL like 'Alta%' and REPORT_ID = 7". If no property differs, no query runs and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function FindBy(ByVal Variable As CLS_ReportQuestionInfo) As List(Of CLS_ReportQuestionInfo)
        Dim l As List(Of CLS_ReportQuestionInfo) = Nothing
        Try
            'METODO calcula que datos fueron consultados
            'para subsanar parametros default o basura
            If Not Variable Is Nothing Then
                Dim str As String = String.Empty
                Dim newobj As New CLS_ReportQuestionInfo
                With Variable
                    ' The comparison ignores case, so a value that differs from the default only
                    ' in letter case adds no condition.
                    If String.Compare(.FieldName, newobj.FieldName, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where LABEL like '" & Replace(.FieldName, "'", "''") & "%'"
                        Else
                            str += " and LABEL like '" & Replace(.FieldName, "'", "''") & "%'"
                        End If
                    End If
                    If String.Compare(.CompareOperator, newobj.CompareOperator, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where PANEL_ID like '" & Replace(.CompareOperator, "'", "''") & "%'"
                        Else
                            str += " and PANEL_ID like '" & Replace(.CompareOperator, "'", "''") & "%'"
                        End If
                    End If
                    If String.Compare(.DefaultValue, newobj.DefaultValue, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where DEFAULT_VALUE like '" & Replace(.DefaultValue, "'", "''") & "%'"
                        Else
                            str += " and DEFAULT_VALUE like '" & Replace(.DefaultValue, "'", "''") & "%'"
                        End If
                    End If
                    If String.Compare(.FilterPrompt, newobj.FilterPrompt, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where FILTER_PROMPT like '" & Replace(.FilterPrompt, "'", "''") & "%'"
                        Else
                            str += " and FILTER_PROMPT like '" & Replace(.FilterPrompt, "'", "''") & "%'"
                        End If
                    End If
                    ' Integer properties are compared with the default value, so a search for
                    ' FIELD_ORDER, PROMPT_INDEX or REPORT_ID equal to that default cannot be
                    ' expressed and the field is left unfiltered.
                    If .HelpId <> newobj.HelpId Then
                        If str = String.Empty Then
                            str += " where FIELD_ORDER = " & .HelpId
                        Else
                            str += " and FIELD_ORDER = " & .HelpId
                        End If
                    End If
                    If .Id <> newobj.Id Then
                        If str = String.Empty Then
                            str += " where PROMPT_INDEX = " & .Id
                        Else
                            str += " and PROMPT_INDEX = " & .Id
                        End If
                    End If
                    If .ReportId <> newobj.ReportId Then
                        If str.Trim = String.Empty Then
                            str += " where REPORT_ID = " & .ReportId
                        Else
                            str += " and REPORT_ID = " & .ReportId
                        End If
                    End If
                    If String.Compare(.FieldTable, newobj.FieldTable, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where FIELD_TABLE like '" & Replace(.FieldTable, "'", "''") & "%'"
                        Else
                            str += " and FIELD_TABLE like '" & Replace(.FieldTable, "'", "''") & "%'"
                        End If
                    End If
                    If String.Compare(.FieldType, newobj.FieldType, True) <> 0 Then
                        If str = String.Empty Then
                            str += " where FIELD_TYPE like '" & Replace(.FieldType, "'", "''") & "%'"
                        Else
                            str += " and FIELD_TYPE like '" & Replace(.FieldType, "'", "''") & "%'"
                        End If
                    End If
                    If String.Compare(.FilterName, newobj.FieldName, True) <> 0 Then
                        If str.Trim = String.Empty Then
                            str += " where FIELD_NAME like '" & Replace(.FilterName, "'", "''") & "%'"
                        Else
                            str += " and FIELD_NAME like '" & Replace(.FilterName, "'", "''") & "%'"
                        End If
                    End If
                    ' The list is created only after a condition exists. A query that matches
                    ' nothing therefore returns an empty list, while a query with no conditions
                    ' returns Nothing.
                    If str.Trim <> String.Empty Then
                        str = " " & str
                        Dim t As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM TRP_REPORTS_QUESTIONS " & str & " ORDER BY PROMPT_INDEX ASC", Me.ConnectionString)
                        l = New List(Of CLS_ReportQuestionInfo)
                        If Not t Is Nothing Then
                            If t.Rows.Count > 0 Then
                                For Each dr As DataRow In t.Rows
                                    ' Rows whose PROMPT_INDEX is null are left out of the result.
                                    If Not IsDBNull(dr("PROMPT_INDEX")) Then l.Add(GetVariable(dr))
                                Next
                            End If
                        End If
                        Return l
                    End If
                End With
            Else
                ' A Nothing argument throws, which the Catch below logs and raises again.
                Throw New Exception("missing data to query variables of the session")
            End If
        Catch ex As Exception
            ' The message is logged to the console and the same exception is thrown again, so
            ' callers still see every failure.
            Console.WriteLine("Query error: " & ex.Message)
            Throw ex
        End Try
    End Function

End Class
End Namespace
