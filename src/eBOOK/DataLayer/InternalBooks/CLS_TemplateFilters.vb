Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_TemplateFilters
#Region "Constantes"
    Public Const bookName As String = "TemplateFilters_Sist"
#End Region
#Region "Propiedades"
    Public Property FilterId As Integer
    Public Property TemplateId As Integer
    Public Property FilterSelection As String = String.Empty
    Public Property FilterDescription As String = String.Empty
    Public Property ModifiedQuery As Boolean = False
    Public Property FilterCollection As List(Of CLS_TemplateFilters_Detail)
#End Region
#Region "Constructores"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the filter from the database right away. If no header row matches, the properties keep
    ''' their defaults and FilterId stays 0. Database errors reach the caller as exceptions.
    ''' </summary>
    Public Sub New(filterid As Integer)
        Call LoadByFilterId(filterid)
    End Sub
#End Region
#Region "Metodos Publicos"
    ''' <summary>
    ''' Saves this filter and its detail rows as one SQL batch and returns the scalar the batch
    ''' yields. When the connection string is missing, FILTROS has no row, or its letter or text is
    ''' blank, nothing runs and the function returns 0, the Integer default.
    ''' </summary>
    Public Function Insert() As Integer
        Dim letra As String = String.Empty
        Dim texto As String = String.Empty
        Dim user As String = String.Empty
        Try
            ' The configuration object must exist and hold a non-blank system connection string
            ' before any SQL runs; otherwise only a console message is written.
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim <> String.Empty Then
                Dim sqlConsulta As String = "| SELECT FIL_LETRA,FIL_TEXTO FROM FILTROS "
                Dim dtc = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sqlConsulta, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Only the first FILTROS row is read. FIL_LETRA feeds the header part of the batch
                ' and FIL_TEXTO feeds each detail part.
                If dtc IsNot Nothing AndAlso dtc.Rows.Count > 0 Then

                    letra = dtc.Rows(0).Item("FIL_LETRA").ToString.Trim
                    texto = dtc.Rows(0).Item("FIL_TEXTO").ToString.Trim
                    ' The user's initials are used only when a user object exists and its Login is
                    ' non-blank. Otherwise user stays String.Empty and is concatenated as such.
                    If LORVAVEX.PROCNASA.GLOBAL.gUsuario IsNot Nothing Then
                        If LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim <> String.Empty Then
                            user = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales
                        End If
                    End If
                    ' Both values from FILTROS must be non-blank after Trim, because each of them
                    ' is built into the statement text.
                    If letra.Trim <> String.Empty AndAlso texto.Trim <> String.Empty Then


                        sqlConsulta = "| INSERT INTO FILTROS ( "
                        ' FilterSelection is cut to its first 4000 characters and
                        ' FilterDescription to its first 1000 with Mid, then passed through
                        ' sqlEscape. TemplateId and the user initials are concatenated unescaped,
                        ' and ModifiedQuery is turned into a literal with IIf.
                        sqlConsulta &= "" & letra & "" & user & "" & TemplateId & "" & PROCNASA.Funciones.sqlEscape(Mid(FilterSelection, 1, 4000)) & "" & PROCNASA.Funciones.sqlEscape(Mid(FilterDescription, 1, 1000)) & "" & IIf(ModifiedQuery, "", "") & "" & "" & "" & ""
                        ' A Nothing or empty FilterCollection adds no detail fragments. Nothing
                        ' entries inside the list are skipped one by one.
                        If FilterCollection IsNot Nothing AndAlso FilterCollection.Count > 0 Then
                            For Each dato As CLS_TemplateFilters_Detail In FilterCollection
                                If dato IsNot Nothing Then
                                    With dato
                                        ' Adds one fragment per detail. The text fields are
                                        ' escaped with sqlEscape. EnvironmentVariable and
                                        ' FieldHelpId are concatenated as they are, and Ask and
                                        ' Obligatorio become literals through IIf.
                                        sqlConsulta &= "" & texto & "" & user & "" & PROCNASA.Funciones.sqlEscape(.VariableName) & "" & PROCNASA.Funciones.sqlEscape(.Concatena) & "" & PROCNASA.Funciones.sqlEscape(.FieldDescription) & "" & PROCNASA.Funciones.sqlEscape(.FieldName) & "" & PROCNASA.Funciones.sqlEscape(.FieldBookType) & "" & PROCNASA.Funciones.sqlEscape(.SectionType) & "" & PROCNASA.Funciones.sqlEscape(.Operator) & "" & PROCNASA.Funciones.sqlEscape(.DefValue) & "" & IIf(.Ask, "", "") & "" & .EnvironmentVariable & "" & .FieldHelpId & "" & IIf(.Obligatorio, "", "") & "" & ""
                                    End With
                                End If
                            Next
                        End If
                        sqlConsulta &= ""
                        sqlConsulta &= ""
                        sqlConsulta = "" & sqlConsulta & ""
                        ' The ExecuteScalar result is converted to the function's Integer return
                        ' type.
                        Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sqlConsulta, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Else
                        Console.WriteLine("")
                    End If
                Else
                    Console.WriteLine("")
                End If
            Else
                Console.WriteLine("")
            End If
        Catch ex As Exception
            ' Callers get a new plain Exception whose message is formatted from the original
            ' message. The original exception type is not carried along.
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the header and detail rows of an existing filter in one SQL batch, using the same
    ''' FILTROS lookup and user-initials rule as Insert. FilterDescription takes no part in this
    ''' statement. Paths that run no SQL return 0.
    ''' </summary>
    Public Function Update() As Integer
        Dim letra As String
        Dim texto As String
        Dim user As String = String.Empty
        Try
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim <> String.Empty Then
                Dim sqlConsulta As String = "| SELECT FIL_LETRA,FIL_TEXTO FROM FILTROS "
                Dim dtc = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sqlConsulta, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dtc IsNot Nothing AndAlso dtc.Rows.Count > 0 Then
                    letra = dtc.Rows(0).Item("FIL_LETRA").ToString.Trim
                    texto = dtc.Rows(0).Item("FIL_TEXTO").ToString.Trim
                    If LORVAVEX.PROCNASA.GLOBAL.gUsuario IsNot Nothing Then
                        If LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim <> String.Empty Then
                            user = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales
                        End If
                    End If
                    If letra.Trim <> String.Empty AndAlso texto.Trim <> String.Empty Then

                        ' Math.Abs makes the id non-negative here. For example, a FilterId of -7
                        ' is written as 7.
                        sqlConsulta = "" & letra & "" & Math.Abs(FilterId) & ""
                        ' The raw FilterId and Math.Abs(FilterId) both appear in this fragment. A
                        ' negative id therefore keeps its sign in one place and loses it in the
                        ' other; with -7, the text gets both -7 and 7.
                        sqlConsulta &= "" & letra & "" & user & "" & FilterId & "" & PROCNASA.Funciones.sqlEscape(Mid(FilterSelection, 1, 4000)) & "" & IIf(ModifiedQuery, "", "") & "" & Math.Abs(FilterId) & "" & "" & "" & ""
                        ' The detail part uses FIL_TEXTO and the absolute id, so its rows are
                        ' keyed the same way as the header's Math.Abs positions.
                        sqlConsulta &= "" & texto & "" & Math.Abs(FilterId) & ""
                        If FilterCollection IsNot Nothing AndAlso FilterCollection.Count > 0 Then
                            For Each dato As CLS_TemplateFilters_Detail In FilterCollection
                                If dato IsNot Nothing Then
                                    With dato


                                        ' Each non-null detail is written with the absolute
                                        ' FilterId and the user initials. Apart from the id, the
                                        ' fields are handled as in Insert: text escaped, two
                                        ' numbers raw, two booleans through IIf.
                                        sqlConsulta &= "" & texto & "" & Math.Abs(FilterId) & "" & user & "" & PROCNASA.Funciones.sqlEscape(.VariableName) & "" & PROCNASA.Funciones.sqlEscape(.Concatena) & "" & PROCNASA.Funciones.sqlEscape(.FieldDescription) & "" & PROCNASA.Funciones.sqlEscape(.FieldName) & "" & PROCNASA.Funciones.sqlEscape(.FieldBookType) & "" & PROCNASA.Funciones.sqlEscape(.SectionType) & "" & PROCNASA.Funciones.sqlEscape(.Operator) & "" & PROCNASA.Funciones.sqlEscape(.DefValue) & "" & IIf(.Ask, "", "") & "" & .EnvironmentVariable & "" & .FieldHelpId & "" & IIf(.Obligatorio, "", "") & "" & ""
                                    End With
                                End If
                            Next
                        End If
                        sqlConsulta &= ""
                        sqlConsulta = "" & sqlConsulta & ""
                        ' As in Insert, the scalar result becomes the Integer return value.
                        Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sqlConsulta, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Else
                        Console.WriteLine("")
                    End If
                Else
                    Console.WriteLine("")
                End If
            Else
                Console.WriteLine("")
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Function
#End Region
#Region "Metodos Privados"
    ''' <summary>
    ''' Fills this instance from the header row of filterId, then loads its detail rows. The detail
    ''' list is looked up with the argument filterId, not with the id read from the row.
    ''' </summary>
    Private Sub LoadByFilterId(filterId As Integer)
        Try
            Dim data As DataTable = GetFilterEnc(filterId)
            If data IsNot Nothing AndAlso data.Rows.Count > 0 Then

                ' Id and template columns are assigned only when not DBNull, so a null keeps the
                ' property at 0.
                If IsDBNull(data.Rows(0).Item("")) = False Then
                    Me.FilterId = data.Rows(0).Item("")
                End If
                If IsDBNull(data.Rows(0).Item("")) = False Then
                    TemplateId = data.Rows(0).Item("")
                End If
                ' String columns go through ToString.Trim, so a DBNull becomes String.Empty
                ' instead of failing.
                FilterSelection = data.Rows(0).Item("").ToString.Trim()
                FilterDescription = data.Rows(0).Item("").ToString.Trim()
                ' ModifiedQuery accepts either a Boolean column or a numeric one. A numeric value
                ' above zero means True; for example, 2 gives True. Zero, negatives and
                ' non-numeric values leave ModifiedQuery at its default, False.
                If IsDBNull(data.Rows(0).Item("")) = False Then
                    If GetType(Boolean).Equals(data.Columns("").DataType) Then
                        ModifiedQuery = CBool(data.Rows(0).Item(""))
                    ElseIf IsNumeric(data.Rows(0).Item("")) AndAlso CInt(data.Rows(0).Item("")) > 0 Then
                        ModifiedQuery = True
                    End If
                End If
                ' FilterCollection stays Nothing when the filter has no detail rows.
                FilterCollection = GetFilterCollection(filterId)
            Else
                Console.WriteLine("")
            End If
        Catch ex As Exception
            ' Logs the failing method's name and the message, then uses Throw so the original
            ' exception and stack trace go up unchanged.
            Console.WriteLine("" & ex.TargetSite.Name & "" & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the header rows for one filter id, read from the table that
    ''' Functions.GetHeaderTableName returns. Unlike the detail lookup, it does not check whether
    ''' that name is blank before querying.
    ''' </summary>
    Public Shared Function GetFilterEnc(filter_id As Integer) As DataTable
        Dim datos As DataTable = Nothing
        Try
            Dim tablename As String = Functions.GetHeaderTableName("")
            datos = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("" & tablename & "" & filter_id & "", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return datos
    End Function
    ''' <summary>
    ''' A blank detail table name raises an exception here, which the Catch block below wraps again,
    ''' so the caller sees a doubly formatted message.
    ''' </summary>
    Public Shared Function GetFilterDetail(filter_id As Integer) As DataTable
        Dim datos As DataTable = Nothing
        Try
            Dim tablename As String = Functions.GetDetailTableName("")
            If tablename.Trim <> String.Empty Then
                datos = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("" & tablename & "" & filter_id & "", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("")
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return datos
    End Function
    ''' <summary>
    ''' Turns each detail row into a CLS_TemplateFilters_Detail in table order. When no rows exist
    ''' the result is Nothing, not an empty list, which is why Insert and Update test for Nothing
    ''' first.
    ''' </summary>
    Public Shared Function GetFilterCollection(filter_id As Integer) As List(Of CLS_TemplateFilters_Detail)
        Dim FilterCollection As List(Of CLS_TemplateFilters_Detail) = Nothing
        Try
            Dim dtDetail As DataTable = GetFilterDetail(filter_id)
            If dtDetail IsNot Nothing AndAlso dtDetail.Rows.Count > 0 Then
                Dim datos As New List(Of CLS_TemplateFilters_Detail)
                For Each dr As DataRow In dtDetail.Rows
                    Dim clase As New CLS_TemplateFilters_Detail()
                    With clase
                        ' A DBNull Id leaves the detail's Id at its default.
                        If IsDBNull(dr.Item("")) = False Then
                            .Id = dr.Item("")
                        End If
                        ' Text columns are trimmed, and DBNull becomes String.Empty through
                        ' ToString.
                        .VariableName = dr.Item("").ToString.Trim()
                        .Concatena = dr.Item("").ToString.Trim()
                        .FieldDescription = dr.Item("").ToString.Trim()
                        .FieldName = dr.Item("").ToString.Trim()
                        .FieldBookType = dr.Item("").ToString.Trim()
                        .SectionType = dr.Item("").ToString.Trim()
                        .Operator = dr.Item("").ToString.Trim()
                        .DefValue = dr.Item("").ToString.Trim()
                        ' Ask, Obligatorio, EnvironmentVariable and FieldHelpId are assigned only
                        ' when not DBNull, so each null keeps the detail's default value.
                        If IsDBNull(dr.Item("")) = False Then
                            .Ask = dr.Item("")
                        End If
                        If IsDBNull(dr.Item("")) = False Then
                            .Obligatorio = dr.Item("")
                        End If
                        If IsDBNull(dr.Item("")) = False Then
                            .EnvironmentVariable = dr.Item("")
                        End If
                        If IsDBNull(dr.Item("")) = False Then
                            .FieldHelpId = dr.Item("")
                        End If
                    End With
                    datos.Add(clase)
                Next
                FilterCollection = datos
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return FilterCollection
    End Function
    ''' <summary>
    ''' Builds one condition from a field type, a column, an operator and a value. If any of the
    ''' four is blank after Trim, the result is String.Empty. The uppercased type chooses the
    ''' branch: the first branch escapes the value, the date branch adds text only for a value
    ''' IsDate accepts, and other types concatenate the value raw.
    ''' </summary>
    Private Shared Function BuildQuery(campo As String, variable As String, tipooperacion As String, valorvariable As String) As String
        Dim queryforfilter As String = String.Empty
        Dim clausulasql As String = String.Empty
        Try
            If campo.Trim <> String.Empty AndAlso variable.Trim <> String.Empty AndAlso tipooperacion.Trim <> String.Empty AndAlso valorvariable.Trim <> String.Empty Then

                Dim vartype As String = campo.ToString.Trim.ToUpper
                Select Case vartype
                    Case "", ""
                        ' In this branch the operator text decides, through IIf, which prefix and
                        ' suffix wrap the escaped value.
                        queryforfilter &= variable.ToString.Trim & "" & IIf(tipooperacion.ToString.Trim = "", "", tipooperacion.ToString.Trim & "") & PROCNASA.Funciones.sqlEscape(valorvariable.ToString.Trim) & IIf(tipooperacion.ToString.Trim = "", "", "")
                    Case ""
                        If IsDate(valorvariable.Trim) Then
                            queryforfilter &= variable.ToString.Trim & "" & tipooperacion.ToString.Trim & "" & valorvariable.ToString.Trim & ""
                        End If
                    Case Else
                        queryforfilter &= variable.ToString.Trim & "" & tipooperacion.ToString.Trim & "" & valorvariable.ToString.Trim
                End Select

            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return queryforfilter
    End Function
    ''' <summary>
    ''' Joins the conditions of the given details into one clause. A detail adds text only when
    ''' FieldName, FieldBookType, Operator and DefValue are all non-blank. An empty or Nothing
    ''' array, or one where no detail qualifies, returns String.Empty.
    ''' </summary>
    Friend Shared Function BuildSqlClause(clausula() As CLS_TemplateFilters_Detail) As String
        Dim sClausulaWhere As String = String.Empty
        Dim sFixedClausula As String = String.Empty
        Try
            If clausula IsNot Nothing AndAlso clausula.Length > 0 Then
                For Each dato As CLS_TemplateFilters_Detail In clausula
                    ' Resetting the fragment on each pass stops a skipped detail from reusing the
                    ' text of the one before it.
                    sFixedClausula = String.Empty
                    If dato IsNot Nothing Then
                        If dato.FieldName.Trim <> String.Empty AndAlso dato.FieldBookType.Trim <> String.Empty AndAlso dato.Operator.Trim <> String.Empty AndAlso dato.DefValue.Trim <> String.Empty Then
                            ' Here FieldBookType is compared after Trim and ToUpper. The date test
                            ' in the ElseIf below compares FieldBookType as it stands, so case and
                            ' spaces matter there.
                            If dato.FieldBookType.Trim.ToUpper = "" OrElse dato.FieldBookType.Trim.ToUpper = "" Then
                                If dato.Operator = "" Then
                                    sFixedClausula = "" & dato.FieldName & "" & PROCNASA.Funciones.sqlEscape(dato.DefValue) & ""
                                Else
                                    sFixedClausula = "" & dato.FieldName & "" & dato.Operator & "" & PROCNASA.Funciones.sqlEscape(dato.DefValue) & ""
                                End If
                            ElseIf dato.FieldBookType = "" Then
                                ' A date-typed detail whose DefValue IsDate rejects adds nothing
                                ' and is left out of the clause.
                                If IsDate(dato.DefValue) Then
                                    sFixedClausula = "" & dato.FieldName & "" & dato.Operator & "" & dato.DefValue & ""
                                End If
                            Else
                                sFixedClausula = "" & dato.FieldName & "" & dato.Operator & "" & dato.DefValue
                            End If
                        End If
                        If sFixedClausula.Trim <> String.Empty Then
                            ' The first fragment that qualifies is added with no joiner. Each
                            ' later one uses its own Concatena to pick the joiner placed before
                            ' it, so the first detail's Concatena is never read. For example, with
                            ' details A, B and C where B has a blank DefValue, the clause is A,
                            ' then C joined by C's Concatena.
                            If sClausulaWhere.Trim = String.Empty Then
                                sClausulaWhere &= sFixedClausula
                            Else
                                If dato.Concatena.Trim.ToUpper = "" Then
                                    sClausulaWhere &= "" & sFixedClausula
                                Else
                                    sClausulaWhere &= "" & sFixedClausula
                                End If
                            End If
                        End If
                    End If
                Next
                ' The wrapper is added only when at least one condition was produced.
                If sClausulaWhere.Trim <> String.Empty Then
                    sClausulaWhere = "" & sClausulaWhere & ""
                End If
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return sClausulaWhere
    End Function
    ''' <summary>
    ''' Returns True when the scalar count query for this template and filter gives a value above
    ''' zero. It runs against CONN_STRING_BOOK, not the system connection string, and returns False
    ''' when the header table name is blank.
    ''' </summary>
    Public Shared Function FilterisValidforTemplate(FilterId As Integer, TemplateId As Integer) As Boolean
        Dim isvalid As Boolean
        Try
            Dim tablename As String = Functions.GetHeaderTableName("")
            If String.IsNullOrEmpty(tablename) = False Then

                Dim result As Integer = PROCNASA.DataAccess.SqlHelper.ExecuteScalar("" & tablename & "" & TemplateId & "" & TemplateId & "" & FilterId & "", LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK)
                If result > 0 Then
                    isvalid = True
                End If
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        Return isvalid
    End Function
    ''' <summary>
    ''' Search by example. Each property of FilterCfg that differs from a freshly built
    ''' CLS_TemplateFilters adds one condition. Because of that, a FilterId or TemplateId of 0, a
    ''' ModifiedQuery of False, or a blank text can never be searched for. Returns Nothing when no
    ''' rows match.
    ''' </summary>
    Public Shared Function FindBy(FilterCfg As CLS_TemplateFilters) As List(Of CLS_TemplateFilters)
        Dim strWhere As String = String.Empty
        Dim FilterFound As List(Of CLS_TemplateFilters) = Nothing
        Try
            Dim TableName As String = Functions.GetHeaderTableName("")
            If FilterCfg IsNot Nothing Then
                If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty Then
                    ' The parameterless constructor does no database work, so this object holds
                    ' only the property defaults used for the comparisons.
                    Dim EmptyObject As New CLS_TemplateFilters

                    With FilterCfg
                        ' Text properties are compared after Trim and ToUpper. A description made
                        ' only of spaces therefore counts as unset and adds no condition.
                        If .FilterDescription.Trim.ToUpper <> EmptyObject.FilterDescription.Trim.ToUpper Then
                            ' Every property follows the same rule: the first condition that
                            ' qualifies starts strWhere and later ones are appended with the
                            ' alternate prefix.
                            If strWhere.Trim = String.Empty Then
                                strWhere &= "" & PROCNASA.Funciones.sqlEscape(.FilterDescription) & ""
                            Else
                                strWhere &= "" & PROCNASA.Funciones.sqlEscape(.FilterDescription) & ""
                            End If
                        End If
                        If .FilterId <> EmptyObject.FilterId Then
                            If strWhere.Trim = String.Empty Then
                                strWhere &= "" & .FilterId
                            Else
                                strWhere &= "" & .FilterId
                            End If
                        End If
                        If .FilterSelection.Trim.ToUpper <> EmptyObject.FilterSelection.Trim.ToUpper Then
                            If strWhere.Trim = String.Empty Then
                                strWhere &= "" & PROCNASA.Funciones.sqlEscape(.FilterSelection) & ""
                            Else
                                strWhere &= "" & PROCNASA.Funciones.sqlEscape(.FilterSelection) & ""
                            End If
                        End If
                        If .ModifiedQuery <> EmptyObject.ModifiedQuery Then
                            If strWhere.Trim = String.Empty Then
                                ' ModifiedQuery is written as 1 or 0. Only 1 can appear, since
                                ' False equals the default and is skipped.
                                strWhere &= "" & IIf(.ModifiedQuery = True, 1, 0)
                            Else
                                strWhere &= "" & IIf(.ModifiedQuery = True, 1, 0)
                            End If
                        End If
                        If .TemplateId <> EmptyObject.TemplateId Then
                            If strWhere.Trim = String.Empty Then
                                strWhere &= "" & .TemplateId
                            Else
                                strWhere &= "" & .TemplateId
                            End If
                        End If
                    End With
                    ' When no property differs, strWhere is replaced by a fixed text, so the query
                    ' still runs against the whole header table.
                    If strWhere.Trim <> String.Empty Then
                        strWhere = "" & strWhere & ""
                    Else
                        strWhere = ""
                    End If
                    Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("" & TableName & strWhere, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim Filters As New List(Of CLS_TemplateFilters)
                        For Each row As DataRow In dt.Rows
                            If IsDBNull(row.Item("")) = False Then
                                ' Each row's id goes through the loading constructor, which runs
                                ' one header query and one detail query per matching filter.
                                Filters.Add(New CLS_TemplateFilters(row.Item("")))
                            End If
                        Next
                        FilterFound = Filters
                    End If
                Else
                    ' A blank table name and a Nothing FilterCfg are both raised inside the Try,
                    ' so they are logged by the Catch block before reaching the caller.
                    Throw New Exception("")
                End If
            Else
                Throw New Exception("")
            End If
        Catch ex As Exception
            Console.WriteLine("" & ex.Message)
            ' Throw ex rethrows the same exception but resets its stack trace to this method.
            Throw ex
        End Try
        Return FilterFound
    End Function
    ''' <summary>
    ''' Returns header rows for a template, with TemplateId placed twice in the query text. Returns
    ''' Nothing when the header table name is blank.
    ''' </summary>
    Public Shared Function GetSimpleHelpByTemplate(TemplateId As Integer) As DataTable
        Dim dtSimpleHelp As DataTable = Nothing
        Try
            Dim tableName As String = Functions.GetHeaderTableName("")
            If tableName IsNot Nothing AndAlso tableName.Trim <> String.Empty Then


                dtSimpleHelp = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("" & tableName & "" & TemplateId & "" & TemplateId & "", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine("" & ex.Message)
            Throw ex
        End Try
        Return dtSimpleHelp
    End Function
    ''' <summary>
    ''' Reads a header table through the SQLDisconectedSchema helper, building the query with
    ''' String.Format from the table name. Returns Nothing when that name is null or empty.
    ''' </summary>
    Public Shared Function GetSimpleHelpTable() As DataTable
        Dim dtSimpleHelp As DataTable = Nothing
        Try
            Dim tableName As String = Functions.GetHeaderTableName("")
            If String.IsNullOrEmpty(tableName) = False Then
                dtSimpleHelp = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("", tableName), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("", ex.Message))
            Throw ex
        End Try
        Return dtSimpleHelp
    End Function

    ''' <summary>
    ''' Looks up a filter id by its description, escaped with sqlEscape. Returns 0 when the table
    ''' name is empty or nothing matches. When several rows match, the first row wins.
    ''' </summary>
    Public Shared Function GetFilterId(FilterDescription As String) As Integer
        Dim dtSimpleHelp As Integer = 0
        Try
            Dim tableName As String = Functions.GetHeaderTableName("")
            If String.IsNullOrEmpty(tableName) = False Then
                Dim dt = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("" & PROCNASA.Funciones.sqlEscape(FilterDescription) & "", tableName), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' CType fails if the column holds DBNull or a value that cannot be converted
                    ' to Integer. The Catch block below logs that failure and rethrows it.
                    dtSimpleHelp = CType(dt.Rows(0).Item(""), Integer)

                End If
            End If
            Return dtSimpleHelp
        Catch ex As Exception
            Console.WriteLine(String.Format("", ex.Message))
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Built the same way as GetSimpleHelpTable, from the header table name through
    ''' SQLDisconectedSchema, but with its own query text. Returns Nothing when the name is empty.
    ''' </summary>
    Public Shared Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
        Dim dtSimpleHelp As DataTable = Nothing
        Try
            Dim tableName As String = Functions.GetHeaderTableName("")
            If String.IsNullOrEmpty(tableName) = False Then
                dtSimpleHelp = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("", tableName), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("", ex.Message))
            Throw ex
        End Try
        Return dtSimpleHelp
    End Function

#End Region
End Class
End Namespace
