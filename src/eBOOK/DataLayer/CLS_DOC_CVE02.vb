Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA


Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Reads and writes rows of table CVE02 through SqlHelper and maps them to
    ''' CLS_TemplateFieldInfo objects. Each data method builds its SQL text by string concatenation
    ''' and runs it against ConnectionString. On any failure the method writes a tagged message to
    ''' the console and throws a new Exception that carries only the original message text.
    ''' </summary>
    Public Class CLS_DOC_CVE02

        ''' <summary>
        ''' The configuration is read once, here. If [GLOBAL].CONFIG is Nothing or its system
        ''' connection string is empty, ConnectionString stays Nothing, and the caller must assign
        ''' it before calling any data method.
        ''' </summary>
        Public Sub New()
            ' AndAlso short-circuits, so SystemConnectionString is only read once CONFIG is known
            ' to be non-null.
            If (Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then
                ' Ya esta cargado el archivo de configuracion
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Every SqlHelper call in this class passes this value, so setting it after construction
        ''' points all later inserts, updates, deletes and queries at another database.
        ''' </summary>
        Public Property ConnectionString As String

#Region "Métodos de inserción"

        ''' <summary>
        ''' Generar un script de inserción
        ''' </summary>
        ''' <param name="FieldInfo">Objeto a insertar en la tabla</param>
        ''' <returns>Devuelve un script concatenado.</returns>
        ''' <remarks></remarks>
        Protected Friend Overridable Function GetInsertScript(ByVal FieldInfo As CLS_TemplateFieldInfo) As String
            ' Holds the finished statement. It is assigned only inside the With block, which runs
            ' only after the null check passes.
            Dim sRet As String

            ' The With block below reads every property of FieldInfo, so the null check must come
            ' first. A null argument therefore fails with this message instead of a
            ' NullReferenceException.
            If (FieldInfo Is Nothing) Then Throw New System.Exception("Se espera que el parámetro no sea nulo")

            With FieldInfo
                ' The statement has no column list, so the 36 values must stay in the table's
                ' physical column order. TemplateId is written twice, at positions 1 and 13, and
                ' FieldName twice, at 10 and 25, matching the CVE_PLANT/PLANTILLA and
                ' CAMPO/CVE_FIELD pairs that the update writes. Every value is quoted, numbers
                ' included. Only text properties pass through ModFunciones.sqlEscape.
                sRet = "insert into CVE02 values('" & .TemplateId & "'," _
                    & "'" & ModFunciones.sqlEscape(.Description) & "'," _
                    & "'" & .HelpId & "'," _
                    & "'" & IIf(.IsMandatory, "1", "0") & "'," _
                    & "'" & .Coord_X & "'," _
                    & "'" & .Coord_Y & "'," _
                    & "'" & .SectionType & "'," _
                    & "'" & .TabIndex & "'," _
                    & "'" & .Width & "'," _
                    & "'" & ModFunciones.sqlEscape(.FieldName) & "'," _
                    & "'" & ModFunciones.sqlEscape(.ParentField) & "'," _
                    & "'" & ModFunciones.sqlEscape(.FilterField) & "'," _
                    & "'" & .TemplateId & "'," _
                    & "'" & ModFunciones.sqlEscape(.BindingField) & "'," _
                    & "'" & IIf(.IsKeyField, "Y", "N") & "'," _
                    & "'" & .BindingTable & "'," _
                    & "'" & IIf(.IsPassword, "Y", "N") & "'," _
                    & "'" & IIf(.Hide, "Y", "N") & "'," _
                    & "'" & .PasswordTable & "'," _
                    & "'" & ModFunciones.sqlEscape(.WebService) & "'," _
                    & "'" & IIf(.Unique, "1", "0") & "'," _
                    & "'" & IIf(.ReadOnly, "Y", "N") & "'," _
                    & "'" & .BaseField & "'," _
                    & "'" & IIf(.Definitive, "1", "0") & "'," _
                    & "'" & ModFunciones.sqlEscape(.FieldName) & "'," _
                    & "'" & ModFunciones.sqlEscape(.Documentation) & "'," _
                    & "'" & ModFunciones.sqlEscape(.SpecialValidation) & "'," _
                    & "'" & ModFunciones.sqlEscape(.SpecialFunction) & "'," _
                    & "'" & IIf(.AutomaticSpecialFunction, "Y", "N") & "'," _
                    & "'" & ModFunciones.sqlEscape(.DefaultValue) & "'," _
                    & "'" & .PageIndex & "'," _
                    & "'" & .EnvironmentVariable & "'," _
                    & "'" & ModFunciones.sqlEscape(.DisplayFormat) & "'," _
                    & "'" & IIf(.ActualizaChecka, "Y", "N") & "'," _
                    & "'" & ModFunciones.sqlEscape(.FunctionInParameters) & "'," _
                    & "'" & ModFunciones.sqlEscape(.FunctionOutParameters) & "')"
            End With

            ' Returns the complete single INSERT statement. Insert runs it; this method does not
            ' touch the database.
            Return sRet
        End Function

        ''' <summary>
        ''' Insertar un objeto en la tabla.
        ''' </summary>
        ''' <param name="FieldInfo">Objeto a insertar</param>
        ''' <returns>Devuelve el número de registros insertados. (deberá ser 1)</returns>
        ''' <remarks></remarks>
        Public Function Insert(ByVal FieldInfo As CLS_TemplateFieldInfo) As Integer
            ' The script is built inside the Try. A null FieldInfo therefore also surfaces as the
            ' "[Insert]" exception, with the "parameter must not be null" text appended.
            Try
                ' Returns whatever integer SqlHelper.ExecuteNonQuery reports for the statement.
                ' The XML doc expects 1 for a successful insert.
                Return SqlHelper.ExecuteNonQuery(GetInsertScript(FieldInfo), Me.ConnectionString)
            Catch ex As Exception
                ' Only ex.Message is kept. The new Exception has no InnerException, so the
                ' original exception type and stack trace are lost to callers.
                Dim sMsg = String.Format("[Insert] Imposible insertar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

#End Region

#Region "Métodos de actualización"
        ''' <summary>
        ''' Returns a two-statement batch separated by semicolons. The first statement rewrites
        ''' every column of the row keyed by CVE_PLANT, SECCION and CAMPO. The second copies a
        ''' subset of descriptive and behavioural columns to every row in the same section whose
        ''' CVE_FIELD equals the field name, but only if the keyed row exists. Layout columns are
        ''' not propagated: coordinates, order, width, page, default value, format, variables,
        ''' read-only and password hide.
        ''' </summary>
        Public Function GetUpdateScript(ByVal FieldInfo As CLS_TemplateFieldInfo) As String
            Try

                ' This message already starts with the method tag, so the wrapped exception from
                ' the Catch shows the tag twice, e.g. "[GetUpdateScript] Imposible actualizar el
                ' elemento. [GetUpdateScript] Se espera que el parámetro no sea nulo".
                If (FieldInfo Is Nothing) Then Throw New System.Exception("[GetUpdateScript] Se espera que el parámetro no sea nulo")

                With FieldInfo
                    ' The key columns CVE_PLANT, SECCION and CAMPO are set to the same values used
                    ' in the WHERE clause, so the first statement never moves the row to another
                    ' key. It also sets CVE_FIELD to FieldName, which makes the keyed row itself
                    ' match the second statement's CVE_FIELD filter afterwards.
                    Return "update CVE02 set CVE_PLANT = '" & .TemplateId & "', " _
                        & "DESCRIP = '" & ModFunciones.sqlEscape(.Description) & "', " _
                        & "HELP_ID = '" & .HelpId & "', " _
                        & "MANDATORY = " & IIf(.IsMandatory, 1, 0) & ", " _
                        & "COORD_X = '" & .Coord_X & "', " _
                        & "COORD_Y = '" & .Coord_Y & "', " _
                        & "SECCION = '" & .SectionType & "', " _
                        & "ORDEN = '" & .TabIndex & "', " _
                        & "LARGO = '" & .Width & "', " _
                        & "CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "', " _
                        & "CAMPO_DEP = '" & ModFunciones.sqlEscape(.ParentField) & "', " _
                        & "CONDICION = '" & ModFunciones.sqlEscape(.FilterField) & "', " _
                        & "PLANTILLA = '" & .TemplateId & "', " _
                        & "BINDING_FIELD = '" & ModFunciones.sqlEscape(.BindingField) & "', " _
                        & "KEY_FIELD = '" & IIf(.IsKeyField, "Y", "N") & "', " _
                        & "BINDING_TABLE = '" & .BindingTable & "', " _
                        & "IS_PASSWORD = '" & IIf(.IsPassword, "Y", "N") & "', " _
                        & "PASSWORD_HIDE = '" & IIf(.Hide, "Y", "N") & "', " _
                        & "PASSWORD_TABLE = '" & .PasswordTable & "', " _
                        & "WEB_SERVICE = '" & ModFunciones.sqlEscape(.WebService) & "', " _
                        & "UNIQUE_FIELD = '" & IIf(.Unique, "1", "0") & "', " _
                        & "READ_ONLY = '" & IIf(.ReadOnly, "Y", "N") & "', " _
                        & "BASE_FIELD = " & .BaseField & ", " _
                        & "CVE_STATUS = '" & IIf(.Definitive, "1", "0") & "', " _
                        & "CVE_FIELD = '" & ModFunciones.sqlEscape(.FieldName) & "', " _
                        & "CVE_DOC_FIELD = '" & ModFunciones.sqlEscape(.Documentation) & "', " _
                        & "CVE_DOC_VALID = '" & ModFunciones.sqlEscape(.SpecialValidation) & "', " _
                        & "CVE_FUNCTION = '" & ModFunciones.sqlEscape(.SpecialFunction) & "', " _
                        & "FUNC_VARREDONLY = '" & IIf(.AutomaticSpecialFunction, "Y", "N") & "', " _
                        & "VALOR_DEFAULT = '" & ModFunciones.sqlEscape(.DefaultValue) & "', " _
                        & "PAG_INDEX = '" & .PageIndex & "', " _
                        & "CVE_VARIABLES = '" & .EnvironmentVariable & "', " _
                        & "CVE_FORMAT = '" & ModFunciones.sqlEscape(.DisplayFormat) & "', " _
                        & "FUNC_CP_PARAM_INP = '" & ModFunciones.sqlEscape(.FunctionInParameters) & "', " _
                        & "FUNC_CP_PARAM_OUT = '" & ModFunciones.sqlEscape(.FunctionOutParameters) & "' " _
                        & "where CVE_PLANT = '" & .TemplateId & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "'" _
                        & ";" _
                        & "update CVE02 set DESCRIP = '" & ModFunciones.sqlEscape(.Description) & "', " _
                        & "MANDATORY = " & IIf(.IsMandatory, 1, 0) & ", " _
                        & "HELP_ID = '" & .HelpId & "', " _
                        & "CAMPO_DEP = '" & ModFunciones.sqlEscape(.ParentField) & "', " _
                        & "CONDICION = '" & ModFunciones.sqlEscape(.FilterField) & "', " _
                        & "BINDING_FIELD = '" & ModFunciones.sqlEscape(.BindingField) & "', " _
                        & "KEY_FIELD = '" & IIf(.IsKeyField, "Y", "N") & "', " _
                        & "BINDING_TABLE = '" & .BindingTable & "', " _
                        & "IS_PASSWORD = '" & IIf(.IsPassword, "Y", "N") & "', " _
                        & "PASSWORD_TABLE = '" & .PasswordTable & "', " _
                        & "WEB_SERVICE = '" & ModFunciones.sqlEscape(.WebService) & "', " _
                        & "UNIQUE_FIELD = '" & IIf(.Unique, 1, 0) & "', " _
                        & "CVE_STATUS = '" & IIf(.Definitive, 1, 0) & "', " _
                        & "CVE_DOC_FIELD = '" & ModFunciones.sqlEscape(.Documentation) & "', " _
                        & "CVE_DOC_VALID = '" & ModFunciones.sqlEscape(.SpecialValidation) & "', " _
                        & "CVE_FUNCTION = '" & ModFunciones.sqlEscape(.SpecialFunction) & "', " _
                        & "FUNC_VARREDONLY = '" & IIf(.AutomaticSpecialFunction, "Y", "N") & "', " _
                        & "FUNC_CP_PARAM_INP = '" & ModFunciones.sqlEscape(.FunctionInParameters) & "', " _
                        & "FUNC_CP_PARAM_OUT = '" & ModFunciones.sqlEscape(.FunctionOutParameters) & "' " _
                        & "where CVE_FIELD = '" & ModFunciones.sqlEscape(.FieldName) & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and exists (select 1 from CVE02 where CVE_PLANT = '" & .TemplateId & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "')" _
                        & ";"

                End With

            Catch ex As Exception
                ' Any failure while building the script is rethrown with the method tag. The
                ' message only, not the original exception, goes to the caller.
                Dim sMsg = String.Format("[GetUpdateScript] Imposible actualizar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function
        ''' <summary>
        ''' Builds the same two statements as the single-argument form, plus conditions on
        ''' CVE_STATUS. The first statement runs only while the keyed row is not definitive (status
        ''' not '1' or NULL). The second propagates only when the keyed row's status is '1'. Update
        ''' never calls this overload, so callers who want the guarded form must build and run this
        ''' script themselves.
        ''' </summary>
        Public Function GetUpdateScript(ByVal FieldInfo As CLS_TemplateFieldInfo, ByVal byCheckaModule As Boolean) As String
            Try

                ' The null check comes before the With block for the same reason as in the
                ' single-argument form. The wrapped message again repeats the method tag.
                If (FieldInfo Is Nothing) Then Throw New System.Exception("[GetUpdateScript] Se espera que el parámetro no sea nulo")

                With FieldInfo
                    ' Statement order matters here. The first statement can set CVE_STATUS to '1'
                    ' when Definitive is True, and the second statement's EXISTS test then sees
                    ' '1'. Example: keyed row has status NULL and Definitive is True, so both
                    ' statements run. If the row already has status '1', the first is skipped and
                    ' only the propagation runs. If Definitive is False on a non-definitive row,
                    ' only the first runs.
                    Return "update CVE02 set CVE_PLANT = '" & .TemplateId & "', " _
                        & "DESCRIP = '" & ModFunciones.sqlEscape(.Description) & "', " _
                        & "HELP_ID = '" & .HelpId & "', " _
                        & "MANDATORY = " & IIf(.IsMandatory, 1, 0) & ", " _
                        & "COORD_X = '" & .Coord_X & "', " _
                        & "COORD_Y = '" & .Coord_Y & "', " _
                        & "SECCION = '" & .SectionType & "', " _
                        & "ORDEN = '" & .TabIndex & "', " _
                        & "LARGO = '" & .Width & "', " _
                        & "CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "', " _
                        & "CAMPO_DEP = '" & ModFunciones.sqlEscape(.ParentField) & "', " _
                        & "CONDICION = '" & ModFunciones.sqlEscape(.FilterField) & "', " _
                        & "PLANTILLA = '" & .TemplateId & "', " _
                        & "BINDING_FIELD = '" & ModFunciones.sqlEscape(.BindingField) & "', " _
                        & "KEY_FIELD = '" & IIf(.IsKeyField, "Y", "N") & "', " _
                        & "BINDING_TABLE = '" & .BindingTable & "', " _
                        & "IS_PASSWORD = '" & IIf(.IsPassword, "Y", "N") & "', " _
                        & "PASSWORD_HIDE = '" & IIf(.Hide, "Y", "N") & "', " _
                        & "PASSWORD_TABLE = '" & .PasswordTable & "', " _
                        & "WEB_SERVICE = '" & ModFunciones.sqlEscape(.WebService) & "', " _
                        & "UNIQUE_FIELD = '" & IIf(.Unique, "1", "0") & "', " _
                        & "READ_ONLY = '" & IIf(.ReadOnly, "Y", "N") & "', " _
                        & "BASE_FIELD = " & .BaseField & ", " _
                        & "CVE_STATUS = '" & IIf(.Definitive, "1", "0") & "', " _
                        & "CVE_FIELD = '" & ModFunciones.sqlEscape(.FieldName) & "', " _
                        & "CVE_DOC_FIELD = '" & ModFunciones.sqlEscape(.Documentation) & "', " _
                        & "CVE_DOC_VALID = '" & ModFunciones.sqlEscape(.SpecialValidation) & "', " _
                        & "CVE_FUNCTION = '" & ModFunciones.sqlEscape(.SpecialFunction) & "', " _
                        & "FUNC_VARREDONLY = '" & IIf(.AutomaticSpecialFunction, "Y", "N") & "', " _
                        & "VALOR_DEFAULT = '" & ModFunciones.sqlEscape(.DefaultValue) & "', " _
                        & "PAG_INDEX = '" & .PageIndex & "', " _
                        & "CVE_VARIABLES = '" & .EnvironmentVariable & "', " _
                        & "CVE_FORMAT = '" & ModFunciones.sqlEscape(.DisplayFormat) & "', " _
                        & "FUNC_CP_PARAM_INP = '" & ModFunciones.sqlEscape(.FunctionInParameters) & "', " _
                        & "FUNC_CP_PARAM_OUT = '" & ModFunciones.sqlEscape(.FunctionOutParameters) & "' " _
                        & "where CVE_PLANT = '" & .TemplateId & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "'" _
                        & " and " _
                        & "(cve_status <> '1' OR cve_status IS NULL)" _
                        & ";" _
                        & "update CVE02 set DESCRIP = '" & ModFunciones.sqlEscape(.Description) & "', " _
                        & "MANDATORY = " & IIf(.IsMandatory, 1, 0) & ", " _
                        & "HELP_ID = '" & .HelpId & "', " _
                        & "CAMPO_DEP = '" & ModFunciones.sqlEscape(.ParentField) & "', " _
                        & "CONDICION = '" & ModFunciones.sqlEscape(.FilterField) & "', " _
                        & "BINDING_FIELD = '" & ModFunciones.sqlEscape(.BindingField) & "', " _
                        & "KEY_FIELD = '" & IIf(.IsKeyField, "Y", "N") & "', " _
                        & "BINDING_TABLE = '" & .BindingTable & "', " _
                        & "IS_PASSWORD = '" & IIf(.IsPassword, "Y", "N") & "', " _
                        & "PASSWORD_TABLE = '" & .PasswordTable & "', " _
                        & "WEB_SERVICE = '" & ModFunciones.sqlEscape(.WebService) & "', " _
                        & "UNIQUE_FIELD = '" & IIf(.Unique, 1, 0) & "', " _
                        & "CVE_STATUS = '" & IIf(.Definitive, 1, 0) & "', " _
                        & "CVE_DOC_FIELD = '" & ModFunciones.sqlEscape(.Documentation) & "', " _
                        & "CVE_DOC_VALID = '" & ModFunciones.sqlEscape(.SpecialValidation) & "', " _
                        & "CVE_FUNCTION = '" & ModFunciones.sqlEscape(.SpecialFunction) & "', " _
                        & "FUNC_VARREDONLY = '" & IIf(.AutomaticSpecialFunction, "Y", "N") & "', " _
                        & "FUNC_CP_PARAM_INP = '" & ModFunciones.sqlEscape(.FunctionInParameters) & "', " _
                        & "FUNC_CP_PARAM_OUT = '" & ModFunciones.sqlEscape(.FunctionOutParameters) & "' " _
                        & "where CVE_FIELD = '" & ModFunciones.sqlEscape(.FieldName) & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and exists (select 1 from CVE02 where CVE_PLANT = '" & .TemplateId & "' " _
                        & "and SECCION = '" & .SectionType & "' " _
                        & "and CAMPO = '" & ModFunciones.sqlEscape(.FieldName) & "'" _
                        & " and " _
                        & "(cve_status = '1'))" _
                        & ";"

                End With

            Catch ex As Exception
                ' Same wrapping as the single-argument form. Callers cannot tell from the message
                ' which overload failed.
                Dim sMsg = String.Format("[GetUpdateScript] Imposible actualizar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function


        ''' <summary>
        ''' Always uses the single-argument, unguarded GetUpdateScript. The batch is passed to
        ''' SqlHelper.ExecuteScalar, and the returned value is converted implicitly to Integer on
        ''' return.
        ''' </summary>
        Public Function Update(ByVal FieldInfo As CLS_TemplateFieldInfo) As Integer
            Try
                ' A null FieldInfo fails inside GetUpdateScript and arrives here already wrapped.
                ' The final message therefore nests "[Update]" around the "[GetUpdateScript]"
                ' text.
                Return SqlHelper.ExecuteScalar(Me.GetUpdateScript(FieldInfo), Me.ConnectionString)
            Catch ex As Exception
                ' Reduces the nested failure to a single message string prefixed with "[Update]".
                Dim sMsg = String.Format("[Update] Imposible actualizar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

#End Region


#Region "Métodos de eliminación"
        Public Function Delete(Id As Integer) As Integer
            Try
                ' Id is an Integer, so String.Format can only insert digits and an optional minus
                ' sign into the statement.
                Return SqlHelper.ExecuteScalar(String.Format("delete from cve02 where id = {0}; SELECT @@ROWCOUNT", Id), Me.ConnectionString)
            Catch ex As Exception
                ' Failures are logged and rethrown with the "[Delete]" tag, keeping only the
                ' message text.
                Dim sMsg = String.Format("[Delete] Imposible eliminar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function
#End Region

#Region "Métodos de consulta"

        ''' <summary>
        ''' Obtener un objeto (mediante su clave dada)
        ''' </summary>
        ''' <param name="Id_Cve02">Clave básica del objeto</param>
        ''' <returns>Devuelve un objeto válido del tipo CLS_TemplateFieldInfo</returns>
        ''' <remarks></remarks>
        Public Function GetEntityObject(Id_Cve02 As Integer) As CLS_TemplateFieldInfo
            ' Stays Nothing unless a row is found, so a missing id returns Nothing instead of
            ' throwing.
            Dim oRet As CLS_TemplateFieldInfo = Nothing

            Try
                ' The id is an Integer converted with CStr, so the WHERE clause holds only a
                ' number. The query selects every column because PopulateObject reads most of them
                ' by name.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("select * from cve02 where id = " & CStr(Id_Cve02), Me.ConnectionString)

                ' Guards both a null table and an empty result. Only the first row is mapped; any
                ' further rows with the same id are ignored.
                If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then
                    oRet = PopulateObject(dt.Rows(0))
                End If

            Catch ex As Exception
                ' Errors raised in PopulateObject are already wrapped, so this message nests the
                ' "[PopulateObject]" text inside "[Retrieve by key]".
                Dim sMsg = String.Format("[Retrieve by key] Imposible mostrar el elemento. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try

            Return oRet
        End Function

#Region "Internal Method"

        ''' <summary>
        ''' Poblar un objeto a partir de un datarow
        ''' </summary>
        ''' <param name="dr">Dato con información</param>
        ''' <returns>Devuelve un elemento del tipo CLS_TemplateFieldInfo</returns>
        ''' <remarks></remarks>
        Private Function PopulateObject(dr As DataRow) As CLS_TemplateFieldInfo
            ' Maps one full CVE02 row to a new CLS_TemplateFieldInfo. It indexes columns by name,
            ' so the row must contain every column read below, or dr(...) throws. That is why
            ' SimpleHelp_FindBy, which selects only six columns, maps its rows by hand instead of
            ' calling this. Properties whose column is NULL keep the default of a new instance.
            Dim objRet As CLS_TemplateFieldInfo

            Try

                ' A null row is turned into an exception here, and the Catch then rewraps it with
                ' the "[PopulateObject]" tag.
                If (Not dr Is Nothing) Then
                    Dim oField As New CLS_TemplateFieldInfo

                    With oField
                        ' Integer columns are assigned only when not DBNull, because CInt on
                        ' DBNull would throw. When the column is NULL the property keeps its
                        ' constructor default.
                        If (Not IsDBNull(dr("Id"))) Then .Id = CInt(dr("Id"))
                        ' FieldType is not read from the row. It is fixed to "CVE02" to mark
                        ' objects built from this table.
                        .FieldType = "CVE02"
                        If (Not IsDBNull(dr("CVE_PLANT"))) Then .TemplateId = CInt(dr("CVE_PLANT"))
                        ' DBNull.ToString() returns an empty string, so a NULL text column becomes
                        ' "" here, never Nothing. Trim also strips the padding that fixed-width
                        ' columns return.
                        .Description = dr("DESCRIP").ToString().Trim
                        If (Not IsDBNull(dr("HELP_ID"))) Then .HelpId = CInt(dr("HELP_ID"))
                        ' Flags are only ever set to True. Anything other than trimmed "1" (such
                        ' as "0", "Y" or NULL) leaves IsMandatory at its default, so the insert
                        ' and update encoding of '1' must match this test.
                        If (dr("MANDATORY").ToString().Trim = "1") Then .IsMandatory = True
                        If (Not IsDBNull(dr("COORD_X"))) Then .Coord_X = CInt(dr("COORD_X"))
                        If (Not IsDBNull(dr("COORD_Y"))) Then .Coord_Y = CInt(dr("COORD_Y"))
                        ' CChar keeps only the first character of the trimmed text, so "D" and
                        ' "DET" both give 'D'. FindBy and the update WHERE clauses quote this
                        ' single character.
                        .SectionType = CChar(dr("SECCION").ToString().Trim())
                        If (Not IsDBNull(dr("ORDEN"))) Then .TabIndex = CInt(dr("ORDEN"))
                        If (Not IsDBNull(dr("LARGO"))) Then .Width = CInt(dr("LARGO"))
                        .ParentField = dr("CAMPO_DEP").ToString().Trim
                        .FilterField = dr("CONDICION").ToString().Trim
                        .BindingField = dr("BINDING_FIELD").ToString().Trim
                        ' ToUpper makes the test case-insensitive, so both 'y' and 'Y' mark the
                        ' field as a key. 'N', NULL and any other text leave it False.
                        If (dr("KEY_FIELD").ToString.Trim.ToUpper = "Y") Then .IsKeyField = True
                        If (Not IsDBNull(dr("BINDING_TABLE"))) Then .BindingTable = CInt(dr("BINDING_TABLE"))
                        If (dr("IS_PASSWORD").ToString().Trim.ToUpper = "Y") Then .IsPassword = True
                        If (dr("PASSWORD_HIDE").ToString().Trim.ToUpper = "Y") Then .Hide = True
                        ' Reads ACTUALIZA_CHECKA, which the insert writes as its 34th value.
                        If (dr("ACTUALIZA_CHECKA").ToString().Trim.ToUpper = "Y") Then .ActualizaChecka = True
                        ' PASSWORD_TABLE is converted only when not NULL, like the other integer
                        ' columns.
                        If (Not IsDBNull(dr("PASSWORD_TABLE"))) Then .PasswordTable = CInt(dr("PASSWORD_TABLE"))
                        .WebService = dr("WEB_SERVICE").ToString.Trim
                        ' UNIQUE_FIELD uses the '1'/'0' encoding, not 'Y'/'N', matching both the
                        ' insert and the update statements.
                        If (dr("UNIQUE_FIELD").ToString().Trim() = "1") Then .Unique = True
                        If (dr("READ_ONLY").ToString().Trim.ToUpper = "Y") Then .ReadOnly = True
                        ' Val parses the leading number in the text and returns 0 for empty text.
                        ' A NULL BASE_FIELD therefore reads as 0, and "12abc" reads as 12. The
                        ' result feeds the unquoted BASE_FIELD value in the update.
                        .BaseField = Val(dr("BASE_FIELD").ToString().Trim())
                        ' CVE_STATUS '1' marks a definitive field. The status-guarded
                        ' GetUpdateScript overload tests this same column to choose between its
                        ' two statements.
                        If (dr("CVE_STATUS").ToString().Trim() = "1") Then .Definitive = True
                        .FieldName = dr("CAMPO").ToString().Trim
                        .Documentation = dr("CVE_DOC_FIELD").ToString().Trim
                        .SpecialValidation = dr("CVE_DOC_VALID").ToString().Trim
                        .SpecialFunction = dr("CVE_FUNCTION").ToString().Trim
                        ' FUNC_VARREDONLY follows the 'Y'/'N' encoding and is checked without
                        ' regard to case.
                        If (dr("FUNC_VARREDONLY").ToString().Trim.ToUpper = "Y") Then .AutomaticSpecialFunction = True
                        .DefaultValue = dr("VALOR_DEFAULT").ToString.Trim
                        ' PAG_INDEX and CVE_VARIABLES are nullable integers. Both keep their
                        ' defaults on NULL.
                        If (Not IsDBNull(dr("PAG_INDEX"))) Then .PageIndex = CInt(dr("PAG_INDEX"))
                        If (Not IsDBNull(dr("CVE_VARIABLES"))) Then .EnvironmentVariable = CInt(dr("CVE_VARIABLES"))
                        .DisplayFormat = dr("CVE_FORMAT").ToString.Trim
                        .FunctionInParameters = dr("FUNC_CP_PARAM_INP").ToString.Trim
                        ' The function parameter columns are plain text, trimmed like the others,
                        ' with NULL read as "".
                        .FunctionOutParameters = dr("FUNC_CP_PARAM_OUT").ToString.Trim

                    End With

                    ' Assigned only on the success path. Every other path leaves through an
                    ' exception, so the final Return never hands back an unassigned object.
                    objRet = oField
                Else
                    Throw New System.Exception("Se espera que el objeto no sea nulo")
                End If

            Catch ex As Exception
                ' Any conversion failure, such as non-numeric text in an integer column or a
                ' missing column name, ends up here. It is rethrown with the "[PopulateObject]"
                ' tag.
                Dim msg = String.Format("[PopulateObject] Imposible encontrar el elemento. {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return objRet
        End Function

#End Region


        ''' <summary>
        ''' Obtener una lista de objetos (mediante una clave/llave)
        ''' </summary>
        ''' <param name="Clave">Clave de búsqueda</param>
        ''' <returns>Una colección de elementos válida</returns>
        ''' <remarks>no se devuelven las columnas CLOB</remarks>
        Public Function FindBy(ByVal Clave As CLS_TemplateFieldInfo) As List(Of CLS_TemplateFieldInfo)
            ' Query-by-example: each property of Clave that differs from a freshly constructed
            ' CLS_TemplateFieldInfo adds one condition, and all conditions are joined with AND.
            ' Text properties match as case-insensitive substrings through LIKE '%...%'. Numeric
            ' properties and the section character must be equal. A value equal to the
            ' new-instance default cannot be searched for, because it looks the same as "no
            ' filter".
            Dim objRet As List(Of CLS_TemplateFieldInfo) = Nothing

            Try
                ' A null key does not throw here. It writes a console message and returns Nothing,
                ' unlike SimpleHelp_FindBy, which throws.
                If (Not Clave Is Nothing) Then
                    ' A new instance serves as the reference. Only properties the caller changed
                    ' from their constructor defaults become conditions.
                    Dim oDefault As New CLS_TemplateFieldInfo
                    ' Starts empty. Each check tests whether anything has been added yet, to
                    ' decide whether its condition needs the " and " prefix.
                    Dim sFilterString As String = String.Empty

                    ' HELP_ID is compared for equality and concatenated as a bare number.
                    If (Clave.HelpId <> oDefault.HelpId) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "HELP_ID = " & Clave.HelpId
                        Else
                            sFilterString &= " and HELP_ID = " & Clave.HelpId
                        End If
                    End If

                    ' String.Compare with ignoreCase True means a value differing only in letter
                    ' case from the default adds no condition. Two Nothing values compare as
                    ' equal, so a Nothing on both sides adds no condition either.
                    If (String.Compare(Clave.Description, oDefault.Description, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            ' The search text is escaped and placed between % wildcards, so "abc"
                            ' matches any description containing "abc".
                            sFilterString &= String.Format("DESCRIP like '%{0}%'", ModFunciones.sqlEscape(Clave.Description))
                        Else
                            sFilterString &= String.Format(" and DESCRIP like '%{0}%'", ModFunciones.sqlEscape(Clave.Description))
                        End If
                    End If

                    ' BINDING_FIELD, CONDICION and CAMPO_DEP follow the same case-insensitive
                    ' difference test and substring LIKE match as DESCRIP.
                    If (String.Compare(Clave.BindingField, oDefault.BindingField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("BINDING_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.BindingField))
                        Else
                            sFilterString &= String.Format(" and BINDING_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.BindingField))
                        End If
                    End If

                    If (String.Compare(Clave.FilterField, oDefault.FilterField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CONDICION like '%{0}%'", ModFunciones.sqlEscape(Clave.FilterField))
                        Else
                            sFilterString &= String.Format(" and CONDICION like '%{0}%'", ModFunciones.sqlEscape(Clave.FilterField))
                        End If
                    End If

                    If (String.Compare(Clave.ParentField, oDefault.ParentField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CAMPO_DEP like '%{0}%'", ModFunciones.sqlEscape(Clave.ParentField))
                        Else
                            sFilterString &= String.Format(" and CAMPO_DEP like '%{0}%'", ModFunciones.sqlEscape(Clave.ParentField))
                        End If
                    End If

                    ' BASE_FIELD is matched exactly, as an unquoted number, like the numeric
                    ' columns that follow.
                    If (Clave.BaseField <> oDefault.BaseField) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("BASE_FIELD = {0}", Clave.BaseField)
                        Else
                            sFilterString &= String.Format(" and BASE_FIELD = {0}", Clave.BaseField)
                        End If
                    End If

                    ' Coordinates are matched exactly and independently, so setting only Coord_X
                    ' filters on X alone.
                    If (Clave.Coord_X <> oDefault.Coord_X) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "COORD_X = " & Clave.Coord_X
                        Else
                            sFilterString &= " and COORD_X = " & Clave.Coord_X
                        End If
                    End If

                    If (Clave.Coord_Y <> oDefault.Coord_Y) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "COORD_Y = " & Clave.Coord_Y
                        Else
                            sFilterString &= " and COORD_Y = " & Clave.Coord_Y
                        End If
                    End If

                    ' CVE_PLANT is the template key. Setting only TemplateId returns every field
                    ' of that template.
                    If (Clave.TemplateId <> oDefault.TemplateId) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "CVE_PLANT = " & Clave.TemplateId
                        Else
                            sFilterString &= " and CVE_PLANT = " & Clave.TemplateId
                        End If
                    End If

                    ' Only this text property checks for Nothing explicitly, so an unset
                    ' DefaultValue never adds a condition, even if a new instance holds a
                    ' different default.
                    If (Not Clave.DefaultValue Is Nothing AndAlso String.Compare(Clave.DefaultValue, oDefault.DefaultValue, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("VALOR_DEFAULT like '%{0}%'", ModFunciones.sqlEscape(Clave.DefaultValue))
                        Else
                            sFilterString &= String.Format(" and VALOR_DEFAULT like '%{0}%'", ModFunciones.sqlEscape(Clave.DefaultValue))
                        End If
                    End If

                    ' The documentation, function and validation columns (CVE_DOC_FIELD,
                    ' CVE_FUNCTION, CVE_DOC_VALID) follow the same substring matching as the other
                    ' text properties.
                    If (String.Compare(Clave.Documentation, oDefault.Documentation, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_DOC_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.Documentation))
                        Else
                            sFilterString &= String.Format(" and CVE_DOC_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.Documentation))
                        End If
                    End If

                    If (String.Compare(Clave.SpecialFunction, oDefault.SpecialFunction, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_FUNCTION like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialFunction))
                        Else
                            sFilterString &= String.Format(" and CVE_FUNCTION like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialFunction))
                        End If
                    End If

                    If (String.Compare(Clave.SpecialValidation, oDefault.SpecialValidation, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_DOC_VALID like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialValidation))
                        Else
                            sFilterString &= String.Format(" and CVE_DOC_VALID like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialValidation))
                        End If
                    End If

                    ' Setting Id narrows the result to at most one row, though the method still
                    ' returns a list.
                    If (Clave.Id <> oDefault.Id) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "Id = " & Clave.Id
                        Else
                            sFilterString &= " and Id = " & Clave.Id
                        End If
                    End If

                    If (Clave.TabIndex <> oDefault.TabIndex) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "ORDEN = " & Clave.TabIndex
                        Else
                            sFilterString &= " and ORDEN = " & Clave.TabIndex
                        End If
                    End If

                    ' CAMPO is matched as a substring, so "RFC" also returns fields such as
                    ' "RFC_EMISOR". Exact field lookup is done in the update scripts, not here.
                    If (String.Compare(Clave.FieldName, oDefault.FieldName, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CAMPO like '%{0}%'", ModFunciones.sqlEscape(Clave.FieldName))
                        Else
                            sFilterString &= String.Format(" and CAMPO like '%{0}%'", ModFunciones.sqlEscape(Clave.FieldName))
                        End If
                    End If

                    ' PAG_INDEX, BINDING_TABLE and PASSWORD_TABLE are compared for equality, the
                    ' same way as the other integer properties.
                    If (Clave.PageIndex <> oDefault.PageIndex) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "PAG_INDEX = " & Clave.PageIndex
                        Else
                            sFilterString &= " and PAG_INDEX = " & Clave.PageIndex
                        End If
                    End If

                    If (Clave.BindingTable <> oDefault.BindingTable) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "BINDING_TABLE = " & Clave.BindingTable
                        Else
                            sFilterString &= " and BINDING_TABLE = " & Clave.BindingTable
                        End If
                    End If

                    If (Clave.PasswordTable <> oDefault.PasswordTable) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "PASSWORD_TABLE = " & Clave.PasswordTable
                        Else
                            sFilterString &= " and PASSWORD_TABLE = " & Clave.PasswordTable
                        End If
                    End If

                    ' The section is a single character, so it is quoted and compared for equality
                    ' rather than with LIKE.
                    If (Clave.SectionType <> oDefault.SectionType) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("SECCION = '{0}'", Clave.SectionType)
                        Else
                            sFilterString &= String.Format(" and SECCION = '{0}'", Clave.SectionType)
                        End If
                    End If

                    ' Both branches produce the same text. One concatenates the width directly and
                    ' the other uses String.Format.
                    If (Clave.Width <> oDefault.Width) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "LARGO = " & Clave.Width
                        Else
                            sFilterString &= String.Format(" and LARGO = {0}", Clave.Width)
                        End If
                    End If

                    ' WHERE is added only when at least one condition was built. A key with every
                    ' property at its default returns the whole table.
                    If (sFilterString.Trim <> String.Empty) Then
                        sFilterString = " where " & sFilterString
                    End If

                    ' select * is needed because PopulateObject reads most of the table's columns
                    ' by name.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable("select * from cve02" & sFilterString, Me.ConnectionString)
                    Dim list As New List(Of CLS_TemplateFieldInfo)

                    ' A null or empty table leaves the list empty. Callers get an empty list, not
                    ' Nothing, whenever a key was supplied.
                    If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then

                        ' Each row goes through PopulateObject. One row that fails to convert
                        ' aborts the whole call, and no partial list is returned.
                        For Each dr As DataRow In dt.Rows
                            list.Add(PopulateObject(dr))
                        Next dr

                    End If

                    objRet = list
                Else
                    Console.WriteLine("FindBy Searchkey expected")
                End If
            Catch ex As Exception
                ' This message carries no method tag, so it reads the same as the one from
                ' SimpleHelp_FindBy.
                Dim sMsg = String.Format("Error al tratar de obtener una colección de valores. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try

            Return objRet
        End Function

        ''' <summary>
        ''' Obtener una lista de objetos (mediante una clave/llave) sólo unas columnas.
        ''' </summary>
        ''' <param name="Clave">Clave de búsqueda</param>
        ''' <returns>Una colección de elementos válida</returns>
        ''' <remarks>No se devuelven las columnas CLOB</remarks>
        Public Function SimpleHelp_FindBy(ByVal Clave As CLS_TemplateFieldInfo) As List(Of CLS_TemplateFieldInfo)
            ' Builds the WHERE clause exactly like FindBy, but selects only six columns and fills
            ' Id, Description, FieldName, SectionType and TabIndex by hand. It is meant for
            ' lightweight lists. A null key throws here instead of returning Nothing.
            Dim objRet As List(Of CLS_TemplateFieldInfo) = Nothing

            Try
                ' Null is handled by the Else branch, which throws inside the Try so the Catch
                ' below wraps it.
                If (Not Clave Is Nothing) Then
                    ' Same default-instance comparison as FindBy. Both methods must be changed
                    ' together to keep their filters identical.
                    Dim oDefault As New CLS_TemplateFieldInfo
                    ' Collects the same AND-joined conditions as FindBy, in the same order.
                    Dim sFilterString As String = String.Empty

                    ' HELP_ID equality condition, as in FindBy.
                    If (Clave.HelpId <> oDefault.HelpId) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "HELP_ID = " & Clave.HelpId
                        Else
                            sFilterString &= " and HELP_ID = " & Clave.HelpId
                        End If
                    End If

                    ' Case-insensitive difference test with substring LIKE, as in FindBy.
                    If (String.Compare(Clave.Description, oDefault.Description, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("DESCRIP like '%{0}%'", ModFunciones.sqlEscape(Clave.Description))
                        Else
                            sFilterString &= String.Format(" and DESCRIP like '%{0}%'", ModFunciones.sqlEscape(Clave.Description))
                        End If
                    End If

                    If (String.Compare(Clave.BindingField, oDefault.BindingField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("BINDING_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.BindingField))
                        Else
                            sFilterString &= String.Format(" and BINDING_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.BindingField))
                        End If
                    End If

                    If (String.Compare(Clave.FilterField, oDefault.FilterField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CONDICION like '%{0}%'", ModFunciones.sqlEscape(Clave.FilterField))
                        Else
                            sFilterString &= String.Format(" and CONDICION like '%{0}%'", ModFunciones.sqlEscape(Clave.FilterField))
                        End If
                    End If

                    If (String.Compare(Clave.ParentField, oDefault.ParentField, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CAMPO_DEP like '%{0}%'", ModFunciones.sqlEscape(Clave.ParentField))
                        Else
                            sFilterString &= String.Format(" and CAMPO_DEP like '%{0}%'", ModFunciones.sqlEscape(Clave.ParentField))
                        End If
                    End If

                    ' BASE_FIELD exact match, unquoted.
                    If (Clave.BaseField <> oDefault.BaseField) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("BASE_FIELD = {0}", Clave.BaseField)
                        Else
                            sFilterString &= String.Format(" and BASE_FIELD = {0}", Clave.BaseField)
                        End If
                    End If

                    If (Clave.Coord_X <> oDefault.Coord_X) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "COORD_X = " & Clave.Coord_X
                        Else
                            sFilterString &= " and COORD_X = " & Clave.Coord_X
                        End If
                    End If

                    If (Clave.Coord_Y <> oDefault.Coord_Y) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "COORD_Y = " & Clave.Coord_Y
                        Else
                            sFilterString &= " and COORD_Y = " & Clave.Coord_Y
                        End If
                    End If

                    ' Template filter. Set TemplateId alone to list a template's fields.
                    If (Clave.TemplateId <> oDefault.TemplateId) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "CVE_PLANT = " & Clave.TemplateId
                        Else
                            sFilterString &= " and CVE_PLANT = " & Clave.TemplateId
                        End If
                    End If

                    ' Explicit Nothing check, as in FindBy, so an unset DefaultValue never becomes
                    ' a condition.
                    If (Not Clave.DefaultValue Is Nothing AndAlso String.Compare(Clave.DefaultValue, oDefault.DefaultValue, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("VALOR_DEFAULT like '%{0}%'", ModFunciones.sqlEscape(Clave.DefaultValue))
                        Else
                            sFilterString &= String.Format(" and VALOR_DEFAULT like '%{0}%'", ModFunciones.sqlEscape(Clave.DefaultValue))
                        End If
                    End If

                    If (String.Compare(Clave.Documentation, oDefault.Documentation, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_DOC_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.Documentation))
                        Else
                            sFilterString &= String.Format(" and CVE_DOC_FIELD like '%{0}%'", ModFunciones.sqlEscape(Clave.Documentation))
                        End If
                    End If

                    If (String.Compare(Clave.SpecialFunction, oDefault.SpecialFunction, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_FUNCTION like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialFunction))
                        Else
                            sFilterString &= String.Format(" and CVE_FUNCTION like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialFunction))
                        End If
                    End If

                    If (String.Compare(Clave.SpecialValidation, oDefault.SpecialValidation, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CVE_DOC_VALID like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialValidation))
                        Else
                            sFilterString &= String.Format(" and CVE_DOC_VALID like '%{0}%'", ModFunciones.sqlEscape(Clave.SpecialValidation))
                        End If
                    End If

                    ' Id equality condition. It narrows the result to a single row at most.
                    If (Clave.Id <> oDefault.Id) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "Id = " & Clave.Id
                        Else
                            sFilterString &= " and Id = " & Clave.Id
                        End If
                    End If

                    If (Clave.TabIndex <> oDefault.TabIndex) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "ORDEN = " & Clave.TabIndex
                        Else
                            sFilterString &= " and ORDEN = " & Clave.TabIndex
                        End If
                    End If

                    If (String.Compare(Clave.FieldName, oDefault.FieldName, True) <> 0) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("CAMPO like '%{0}%'", ModFunciones.sqlEscape(Clave.FieldName))
                        Else
                            sFilterString &= String.Format(" and CAMPO like '%{0}%'", ModFunciones.sqlEscape(Clave.FieldName))
                        End If
                    End If

                    If (Clave.PageIndex <> oDefault.PageIndex) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "PAG_INDEX = " & Clave.PageIndex
                        Else
                            sFilterString &= " and PAG_INDEX = " & Clave.PageIndex
                        End If
                    End If

                    If (Clave.BindingTable <> oDefault.BindingTable) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "BINDING_TABLE = " & Clave.BindingTable
                        Else
                            sFilterString &= " and BINDING_TABLE = " & Clave.BindingTable
                        End If
                    End If

                    If (Clave.PasswordTable <> oDefault.PasswordTable) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "PASSWORD_TABLE = " & Clave.PasswordTable
                        Else
                            sFilterString &= " and PASSWORD_TABLE = " & Clave.PasswordTable
                        End If
                    End If

                    ' Section is compared as a quoted single character.
                    If (Clave.SectionType <> oDefault.SectionType) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= String.Format("SECCION = '{0}'", Clave.SectionType)
                        Else
                            sFilterString &= String.Format(" and SECCION = '{0}'", Clave.SectionType)
                        End If
                    End If

                    If (Clave.Width <> oDefault.Width) Then
                        If (sFilterString.Trim = String.Empty) Then
                            sFilterString &= "LARGO = " & Clave.Width
                        Else
                            sFilterString &= String.Format(" and LARGO = {0}", Clave.Width)
                        End If
                    End If

                    ' With no conditions, the six columns of every row are returned.
                    If (sFilterString.Trim <> String.Empty) Then
                        sFilterString = " where " & sFilterString
                    End If

                    ' PopulateObject cannot be used with this column list, because it reads many
                    ' columns absent here and would throw on the first one.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable("select id, cve_field, descrip, seccion, campo, orden from cve02" & sFilterString, Me.ConnectionString)
                    Dim list As New List(Of CLS_TemplateFieldInfo)

                    If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then

                        For Each dr As DataRow In dt.Rows
                            Dim oObj As New CLS_TemplateFieldInfo

                            With oObj
                                ' Id is converted without a DBNull check. Only ORDEN below is
                                ' guarded against NULL.
                                .Id = CInt(dr("Id"))
                                ' NULL text columns become "" through DBNull.ToString(), as in
                                ' PopulateObject.
                                .Description = dr("DESCRIP").ToString().Trim
                                .FieldName = dr("CAMPO").ToString().Trim
                                ' CChar keeps the first character of the trimmed section text, as
                                ' in PopulateObject.
                                .SectionType = CChar(dr("SECCION").ToString().Trim())
                                ' ORDEN may be NULL, so TabIndex is set only when a value exists.
                                If (Not IsDBNull(dr("ORDEN"))) Then .TabIndex = CInt(dr("ORDEN"))

                            End With

                            ' Objects built here have only the five mapped properties. Everything
                            ' else keeps constructor defaults, so they are not suitable input for
                            ' Update or Insert.
                            list.Add(oObj)
                        Next dr

                    End If

                    ' Empty results give an empty list. Nothing is never returned, because a null
                    ' key throws.
                    objRet = list
                Else
                    ' Thrown inside the Try, so callers see "Error al tratar de obtener una
                    ' colección de valores. FindBy Searchkey expected".
                    Throw New Exception("FindBy Searchkey expected")
                End If
            Catch ex As Exception
                ' Every failure in this method, including a bad key and conversion errors, is
                ' rethrown with this untagged message.
                Dim sMsg = String.Format("Error al tratar de obtener una colección de valores. {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try

            Return objRet
        End Function

#End Region

    End Class
End Namespace
