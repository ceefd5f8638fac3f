' Reads and writes process-result records for the "ResultadoProcesos" book in SQL Server. Each
' record is a header row, found by Id or ExecutionKey, with optional detail rows. The overloads
' without a connection argument use the ConnectionString property, which the constructor fills
' from the global config; they resolve table names through CLS_MAESTRA or pass field-value lists
' from GetParameters and GetParametersDetail to Functions.InsertinBook and UpdateinBook. The
' overloads that take a connection string run only when [GLOBAL].ConnectionExistsDbMinetra is Yes,
' and they build SQL text directly against the fixed MINETRA_ tables, escaping text through
' SqlText. Both families map result rows through the private GetEntityObject(row) and
' GetEntityObjectDetail.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.InternalBooks
    ''' <summary> Class Info </summary>
    Public Class CLS_ResultadoProceso_DAL

        '****************************Atributos***********************
        Public Const BookName As String = "ResultadoProcesos"

#Region "Constructor(s)"

        ''' <summary>
        ''' Constructor of the class 
        ''' </summary>
        Public Sub New()
            ' When the global config or its system connection string is missing or empty,
            ' ConnectionString stays Nothing, and the property-based overloads then rely on the
            ' caller setting it before use.
            If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If

        End Sub

        ''' <summary>
        ''' Used by the overloads that take no connection argument and passed on to CLS_MAESTRA;
        ''' overloads with a ConnectionString parameter shadow this property, so inside them the
        ''' name means the argument, not this value.
        ''' </summary>
        Public Property ConnectionString As String

#End Region

#Region "Metodos Get, Insert, Update, Delete"

        ''' <summary>
        ''' Retorna un objeto CLS_ResultadoProceso_Info
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_ResultadoProceso_Info
            ' Reads one header row by numeric Id and returns Nothing when no row matches; a blank
            ' table name is turned into an exception before any query runs.
            Try
                ' The header table name is looked up at run time through CLS_MAESTRA using
                ' BookName, so this overload can read a table other than
                ' MINETRA_ResultadoProcesos.
                Dim tbl_CLS_ResultadoProceso_Name As String = (New CLS_MAESTRA With {.ConnectionString = ConnectionString}).GetHeaderTableName(BookName)
                ' This throw is caught by the method's own Catch, so callers receive it wrapped
                ' inside the "Error intentando obtener el objeto" message.
                If String.IsNullOrWhiteSpace(tbl_CLS_ResultadoProceso_Name) Then Throw New Exception(String.Format("No es posible determinar el nombre de la {0} en la base de datos.", BookName))

                ' The Id is an Integer, so it goes into the WHERE clause as a numeric literal,
                ' e.g. Id 42 gives "WHERE ResultadoProcesos.Id = 42"; the column list must include
                ' every column that GetEntityObject(row) reads without a Contains check.
                Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT ResultadoProcesos.Id, ResultadoProcesos.ExecutionKey, ResultadoProcesos.ProcessCode, ResultadoProcesos.StartDate, ResultadoProcesos.EndDate, ResultadoProcesos.Caption, ResultadoProcesos.Description, ResultadoProcesos.SuccessExecution, ResultadoProcesos.AttachedFiles, ResultadoProcesos.Data0, ResultadoProcesos.Data1, ResultadoProcesos.Data2, ResultadoProcesos.Data3, ResultadoProcesos.Data4, ResultadoProcesos.Data5, ResultadoProcesos.Data6, ResultadoProcesos.Data7, ResultadoProcesos.Data8, ResultadoProcesos.Data9, ResultadoProcesos.ProjectId FROM {0} ResultadoProcesos WHERE ResultadoProcesos.Id = {1}", tbl_CLS_ResultadoProceso_Name, Id), ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first matching row is mapped; any other rows are ignored.
                    Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                ' Only ex.Message is carried into the new exception; the original is not attached
                ' as the inner exception, so its type and stack trace do not reach the caller.
                Throw New Exception(String.Format("Error intentando obtener el objeto. Método GetEntityObject. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Retorna un objeto CLS_ResultadoProceso_Info
        ''' </summary>
        Public Function GetEntityObject(Id As Integer, ConnectionString As String) As CLS_ResultadoProceso_Info
            ' Same mapping as the overload above, but it reads the fixed table
            ' MINETRA_ResultadoProcesos through the connection string passed in.
            Try
                ' When the global flag is anything but Yes, no query runs and Nothing is returned,
                ' which is the same result as an Id with no row, so callers cannot tell the two
                ' cases apart.
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes Then
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT ResultadoProcesos.Id, ResultadoProcesos.ExecutionKey, ResultadoProcesos.ProcessCode, ResultadoProcesos.StartDate, ResultadoProcesos.EndDate, ResultadoProcesos.Caption, ResultadoProcesos.Description, ResultadoProcesos.SuccessExecution, ResultadoProcesos.AttachedFiles, ResultadoProcesos.Data0, ResultadoProcesos.Data1, ResultadoProcesos.Data2, ResultadoProcesos.Data3, ResultadoProcesos.Data4, ResultadoProcesos.Data5, ResultadoProcesos.Data6, ResultadoProcesos.Data7, ResultadoProcesos.Data8, ResultadoProcesos.Data9, ResultadoProcesos.ProjectId FROM MINETRA_ResultadoProcesos ResultadoProcesos WHERE ResultadoProcesos.Id = {0}", Id), ConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error intentando obtener el objeto. Método GetEntityObject. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el resultado del proceso identificado con [ExecutionKey]
        ''' </summary>
        ''' <param name="ExecutionKey">Clave de ejecución</param>
        Public Function GetProcessResult(ExecutionKey As String) As DataTable
            Try
                ' A null, empty or whitespace key skips the query and returns Nothing.
                If Not String.IsNullOrWhiteSpace(ExecutionKey) Then
                    ' SqlText doubles embedded quotes so the key stays inside the quoted literal;
                    ' SELECT * returns whatever columns the table has, and the caller gets the raw
                    ' DataTable rather than mapped objects.
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM MINETRA_ResultadoProcesos WHERE ExecutionKey = '{0}'", SqlText(ExecutionKey)), ConnectionString)
                    ' An empty result is reported as Nothing rather than as an empty table, so
                    ' callers need to test only for Nothing.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then Return dt
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo un error en GetProcessResult. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el resultado del proceso identificado con [ExecutionKey]
        ''' </summary>
        Public Function GetProcessResultAndDetails(ExecutionKey As String, NumberFieldsToDisplay As Integer) As List(Of CLS_ResultadoProceso_Info)
            ' Builds the header objects for one execution key and fills each one's FieldsRelations
            ' with its detail rows; it returns an empty list, never Nothing, when the key is blank
            ' or no header matches.
            Try
                Dim oResultadoProcesos As New List(Of CLS_ResultadoProceso_Info)

                If Not String.IsNullOrWhiteSpace(ExecutionKey) Then
                    ' This instance's ConnectionString serves both the registry lookup and the
                    ' queries below.
                    Dim detAlias = New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                    Dim tbl_CLS_ResultadoProcesoDet_Name As String = detAlias.GetDetailTableName(BookName)

                    Dim tblResultadoProcesosDetail As DataTable
                    ' Header rows come from the fixed table MINETRA_ResultadoProcesos while the
                    ' detail table name comes from CLS_MAESTRA, so both tables must be reachable
                    ' through the same connection.
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM MINETRA_ResultadoProcesos WHERE ExecutionKey = '{0}'", SqlText(ExecutionKey)), Me.ConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                        Dim strReturnFields As String = String.Empty
                        ' Zero or a negative count reads every detail row; a count of 5 reads the
                        ' first five (TOP 5).
                        If NumberFieldsToDisplay > 0 Then strReturnFields = String.Format("TOP {0} ", NumberFieldsToDisplay)

                        For Each drP As DataRow In dt.Rows
                            ' Every header row is mapped first, because its Id is needed to filter
                            ' the detail rows, which the book links by the header key Id.
                            Dim ResultadoProceso = GetEntityObject(drP)
                            ' With NumberFieldsToDisplay 3, header Id 42 and a resolved detail
                            ' table T, the query becomes "SELECT TOP 3 * FROM T WHERE Id = 42";
                            ' there is no ORDER BY, so the server decides which three rows come
                            ' back.
                            tblResultadoProcesosDetail = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT {0}* FROM {1} WHERE Id = {2}", strReturnFields, tbl_CLS_ResultadoProcesoDet_Name, ResultadoProceso.Id), Me.ConnectionString)
                            ' A header with no detail rows is still added to the result, with
                            ' FieldsRelations left as the new entity created it.
                            If Not tblResultadoProcesosDetail Is Nothing AndAlso tblResultadoProcesosDetail.Rows.Count > 0 Then
                                For Each drD As DataRow In tblResultadoProcesosDetail.Rows
                                    ' FieldsRelations is used here without a null check, so a new
                                    ' CLS_ResultadoProceso_Info must already hold a list in it.
                                    ResultadoProceso.FieldsRelations.Add(GetEntityObjectDetail(drD))
                                Next
                            End If
                            ' Headers keep the order of the first query, and each one costs a
                            ' separate detail query, so N headers take N + 1 round trips.
                            oResultadoProcesos.Add(ResultadoProceso)
                        Next
                    End If
                End If
                Return oResultadoProcesos
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo un error en GetProcessResult. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el resultado del proceso identificado con [ExecutionKey]
        ''' </summary>
        ''' <param name="ExecutionKey">Clave de ejecución</param>
        Public Function GetProcessResultAndDetails(ExecutionKey As String, NumberFieldsToDisplay As Integer, ConnectionString As String) As List(Of CLS_ResultadoProceso_Info)
            ' Returns an empty list when the global flag is not Yes, the key is blank or no header
            ' matches; the connection used is the argument, not the property.
            Try
                Dim oResultadoProcesos As New List(Of CLS_ResultadoProceso_Info)

                ' This overload reads the fixed tables MINETRA_ResultadoProcesos and
                ' MINETRA_ResultadoProcesosDet instead of resolving names through CLS_MAESTRA.
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes AndAlso Not String.IsNullOrWhiteSpace(ExecutionKey) Then
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM MINETRA_ResultadoProcesos WHERE ExecutionKey = '{0}'", SqlText(ExecutionKey)), ConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                        Dim strReturnFields As String = String.Empty
                        ' The same TOP rule as the other overload applies: 0 or less reads every
                        ' detail row, and 5 reads at most five rows for each header.
                        If NumberFieldsToDisplay > 0 Then strReturnFields = String.Format("TOP {0} ", NumberFieldsToDisplay)

                        Dim tblResultadoProcesosDetail As DataTable
                        For Each drP As DataRow In dt.Rows
                            Dim ResultadoProceso = GetEntityObject(drP)
                            ' Detail rows are linked here through ProcessId, the column that
                            ' Insert(EntityObject, ConnectionString) fills with the new header
                            ' key, so a header stored with Id 42 gets its details from "WHERE
                            ' ProcessId = 42".
                            tblResultadoProcesosDetail = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT {0}* FROM MINETRA_ResultadoProcesosDet WHERE ProcessId = {1}", strReturnFields, ResultadoProceso.Id), ConnectionString)
                            If Not tblResultadoProcesosDetail Is Nothing AndAlso tblResultadoProcesosDetail.Rows.Count > 0 Then
                                For Each drD As DataRow In tblResultadoProcesosDetail.Rows
                                    ResultadoProceso.FieldsRelations.Add(GetEntityObjectDetail(drD))
                                Next
                            End If
                            ' Each header is added whether or not any detail rows were found.
                            oResultadoProcesos.Add(ResultadoProceso)
                        Next
                    End If

                End If
                Return oResultadoProcesos
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo un error en GetProcessResult. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el resultado del proceso identificado con [ExecutionKey]
        ''' </summary>
        ''' <param name="ExecutionKey">Clave de ejecución</param>
        Public Function GetProcessResult(ExecutionKey As String, ConnectionString As String) As DataTable
            Try
                ' Returns Nothing when the flag is not Yes or when no row matches.
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes Then
                    ' A blank key is still queried here: SqlText(Nothing) returns Nothing,
                    ' String.Format writes that as an empty string, and the query then searches
                    ' for ExecutionKey = ''.
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM MINETRA_ResultadoProcesos WHERE ExecutionKey = '{0}'", SqlText(ExecutionKey)), ConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then Return dt
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo un error en GetProcessResult. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el resultado del proceso identificado con [ExecutionKey] y [ProjectId]
        ''' </summary>
        ''' <param name="ExecutionKey">Clave de ejecución</param>
        Public Function GetProcessResult(ExecutionKey As String, ProjectId As Integer, ConnectionString As String) As DataTable
            Try
                ' Both conditions must hold, or Nothing is returned without running a query.
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes AndAlso Not String.IsNullOrWhiteSpace(ExecutionKey) Then
                    ' ProjectId is an Integer and goes in unquoted, so key K and project 7 give
                    ' "WHERE ExecutionKey = 'K' AND ProjectId = 7".
                    Dim dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM MINETRA_ResultadoProcesos WHERE ExecutionKey = '{0}' AND ProjectId = {1}", SqlText(ExecutionKey), ProjectId), ConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then Return dt
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Hubo un error en GetProcessResult. Detalle: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Retorna un objeto CLS_ResultadoProceso_Info
        ''' </summary>
        Private Function GetEntityObject(row As Data.DataRow) As CLS_ResultadoProceso_Info
            ' Maps one header DataRow onto a new entity; a null row returns Nothing, and any
            ' DBNull column leaves the matching property at its default value.
            Try
                If row Is Nothing Then Return Nothing
                Dim Obj As New CLS_ResultadoProceso_Info
                With Obj
                    ' CInt, CDate and CBool convert the stored values, and a value of an
                    ' incompatible type raises an exception that the Catch below rewraps.
                    If Not IsDBNull(row("Id")) Then .Id = CInt(row("Id"))
                    If Not IsDBNull(row("ExecutionKey")) Then .ExecutionKey = CStr(row("ExecutionKey"))
                    If Not IsDBNull(row("ProcessCode")) Then .ProcessCode = CStr(row("ProcessCode"))
                    If Not IsDBNull(row("StartDate")) Then .StartDate = CDate(row("StartDate"))
                    If Not IsDBNull(row("EndDate")) Then .EndDate = CDate(row("EndDate"))
                    ' Caption is the only column checked for existence, so rows from a table
                    ' without it still map; every other column read here must exist, or the
                    ' DataRow indexer throws an ArgumentException.
                    If row.Table.Columns.Contains("Caption") AndAlso Not IsDBNull(row("Caption")) Then .Caption = CStr(row("Caption"))
                    If Not IsDBNull(row("Description")) Then .Description = CStr(row("Description"))
                    If Not IsDBNull(row("SuccessExecution")) Then .SuccessExecution = CBool(row("SuccessExecution"))
                    If Not IsDBNull(row("AttachedFiles")) Then .AttachedFiles = CStr(row("AttachedFiles"))
                    If Not IsDBNull(row("Data0")) Then .Data0 = CStr(row("Data0"))
                    If Not IsDBNull(row("Data1")) Then .Data1 = CStr(row("Data1"))
                    If Not IsDBNull(row("Data2")) Then .Data2 = CStr(row("Data2"))
                    If Not IsDBNull(row("Data3")) Then .Data3 = CStr(row("Data3"))
                    If Not IsDBNull(row("Data4")) Then .Data4 = CStr(row("Data4"))
                    If Not IsDBNull(row("Data5")) Then .Data5 = CStr(row("Data5"))
                    If Not IsDBNull(row("Data6")) Then .Data6 = CStr(row("Data6"))
                    If Not IsDBNull(row("Data7")) Then .Data7 = CStr(row("Data7"))
                    If Not IsDBNull(row("Data8")) Then .Data8 = CStr(row("Data8"))
                    If Not IsDBNull(row("Data9")) Then .Data9 = CStr(row("Data9"))
                    If Not IsDBNull(row("ProjectId")) Then .ProjectId = CInt(row("ProjectId"))
                End With
                Return Obj
            Catch ex As Exception
                Throw New Exception(String.Format("Error obteniendo la entidad de datos;Detail:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Inserta un nuevo registro relacionado a un objeto CLS_ResultadoProceso_Info
        ''' </summary>
        Public Function Insert(EntityObject As CLS_ResultadoProceso_Info) As Integer
            ' Hands the header fields and detail field lists to Functions.InsertinBook under
            ' BookName and returns its Integer result unchanged.
            Try
                If EntityObject IsNot Nothing Then _
                Return Functions.InsertinBook(BookName, GetParameters(EntityObject), GetParametersDetail(EntityObject.FieldsRelations), ConnectionString)
                ' Reached only for a null entity; the Catch rewraps the throw in the "No es
                ' posible Agregar" message and also writes that message to the console.
                Throw New Exception("Entity Object is null")
            Catch ex As Exception
                Dim mensaje As String = String.Format("No es posible Agregar el nuevo libro. Detalle: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Inserta un nuevo registro relacionado a un objeto CLS_ResultadoProceso_Info
        ''' </summary>
        Public Function Insert(EntityObject As CLS_ResultadoProceso_Info, ConnectionString As String) As Integer
            ' Builds one SQL batch that inserts the header and all of its details and ends by
            ' selecting the new header key, so everything goes to the server in a single
            ' ExecuteScalar call.
            Try
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes AndAlso EntityObject IsNot Nothing Then

                    Dim scriptSQL As New Text.StringBuilder("-- Resultado de proceso")
                    scriptSQL.AppendLine()
                    scriptSQL.AppendLine("-- Encabezado")
                    ' Ownership takes the current user's initials, each text value is escaped by
                    ' SqlText and quoted, dates are written as yyyy-MM-dd so the time of day is
                    ' dropped, SuccessExecution becomes 1 or 0, and InsertDate comes from the
                    ' server clock via GETDATE().
                    scriptSQL.AppendFormat("INSERT INTO MINETRA_ResultadoProcesos (Ownership, ExecutionKey, ProcessCode, Caption, Description, AttachedFiles, Data0, Data1, Data2, Data3, Data4, Data5, Data6, Data7, Data8, Data9, StartDate, EndDate, SuccessExecution, ProjectId, InsertDate) VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', '{9}', '{10}', '{11}', '{12}', '{13}', '{14}', '{15}', '{16}', '{17}', '{18}', '{19}', GETDATE()); ", [GLOBAL].gUsuario.Iniciales, SqlText(EntityObject.ExecutionKey), SqlText(EntityObject.ProcessCode), SqlText(EntityObject.Caption), SqlText(EntityObject.Description), SqlText(EntityObject.AttachedFiles), SqlText(EntityObject.Data0), SqlText(EntityObject.Data1), SqlText(EntityObject.Data2), SqlText(EntityObject.Data3), SqlText(EntityObject.Data4), SqlText(EntityObject.Data5), SqlText(EntityObject.Data6), SqlText(EntityObject.Data7), SqlText(EntityObject.Data8), SqlText(EntityObject.Data9), Format(EntityObject.StartDate, "yyyy-MM-dd"), Format(EntityObject.EndDate, "yyyy-MM-dd"), If(EntityObject.SuccessExecution = True, 1, 0), EntityObject.ProjectId)
                    scriptSQL.AppendLine()
                    ' SCOPE_IDENTITY yields the identity created by the INSERT above within this
                    ' batch.
                    scriptSQL.AppendLine("SELECT SCOPE_IDENTITY();")
                    ' The detail tuples below refer to @ResultadoProcesosId, so this declaration
                    ' must come after the header INSERT and before the detail INSERT.
                    scriptSQL.AppendLine("DECLARE @ResultadoProcesosId int = @@IDENTITY;")
                    ' Agrega los detalles
                    If EntityObject.FieldsRelations IsNot Nothing AndAlso EntityObject.FieldsRelations.Count > 0 Then
                        Dim strBuilder As New Text.StringBuilder
                        Dim partialWritten As Boolean = False
                        ' All details go into one INSERT with a multi-row VALUES list, and SQL
                        ' Server accepts at most 1000 row value expressions in one such list.
                        strBuilder.AppendFormat("INSERT INTO MINETRA_ResultadoProcesosDet (Ownership, DetExecutionKey, DetData0, DetData1, DetData2, DetData3, DetData4, DetData5, DetData6, DetData7, DetData8, DetData9, DetData10, DetData11, DetData12, DetData13, DetData14, DetData15, DetData16, DetData17, DetData18, DetData19, ProcessId) VALUES")
                        For Each det In EntityObject.FieldsRelations
                            ' The flag puts a comma before every tuple except the first, so three
                            ' details produce "VALUES(...),(...),(...)".
                            If partialWritten = True Then strBuilder.Append(",")
                            ' Every detail row gets ProcessId = @ResultadoProcesosId, the key of
                            ' the header inserted just before it, and no detail Id is sent.
                            strBuilder.AppendFormat("('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', '{9}', '{10}', '{11}', '{12}', '{13}', '{14}', '{15}', '{16}', '{17}', '{18}', '{19}', '{20}', '{21}', @ResultadoProcesosId)", [GLOBAL].gUsuario.Iniciales, SqlText(det.DetExecutionKey), SqlText(det.DetData0), SqlText(det.DetData1), SqlText(det.DetData2), SqlText(det.DetData3), SqlText(det.DetData4), SqlText(det.DetData5), SqlText(det.DetData6), SqlText(det.DetData7), SqlText(det.DetData8), SqlText(det.DetData9), SqlText(det.DetData10), SqlText(det.DetData11), SqlText(det.DetData12), SqlText(det.DetData13), SqlText(det.DetData14), SqlText(det.DetData15), SqlText(det.DetData16), SqlText(det.DetData17), SqlText(det.DetData18), SqlText(det.DetData19))
                            partialWritten = True
                        Next
                        strBuilder.Append(";"c)
                        scriptSQL.AppendLine(strBuilder.ToString)
                    End If
                    ' Selects the same header key again as the last result of the batch.
                    scriptSQL.AppendLine("SELECT @ResultadoProcesosId;")

                    ' CInt converts whatever value ExecuteScalar returns into the Integer result.
                    Return CInt(DataAccess.SqlHelper.ExecuteScalar(scriptSQL.ToString, ConnectionString))
                End If
                ' Reached when the global flag is not Yes as well as when the entity is null, and
                ' both cases raise the same message.
                Throw New Exception("Entity Object is null")
            Catch ex As Exception
                Dim mensaje As String = String.Format("No es posible Agregar el nuevo libro. Detalle: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Actualiza el registro que se encuentra en la base de datos que es igual al que se tiene en el momento.
        ''' </summary>
        Public Function Update(EntityObject As CLS_ResultadoProceso_Info) As Integer
            Try
                ' Hands the header fields, the detail field lists and EntityObject.Id, the key of
                ' the row to change, to Functions.UpdateinBook.
                If EntityObject IsNot Nothing Then _
                Return Functions.UpdateinBook(BookName, GetParameters(EntityObject), GetParametersDetail(EntityObject.FieldsRelations), EntityObject.Id, ConnectionString)
                Throw New Exception("Entity Object is null")
            Catch ex As Exception
                Dim mensaje As String = String.Format("No es posible actualizar el libro. Detalle: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Actualiza el registro en la base de datos [ConnectionString], con la información que se ingresa en el método.
        ''' </summary>
        Public Function Update(EntityObject As CLS_ResultadoProceso_Info, ConnectionString As String) As Integer
            Try
                If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Yes AndAlso EntityObject IsNot Nothing Then

                    ' Only the header row is written; this overload leaves FieldsRelations and the
                    ' detail table untouched.
                    Dim scriptSQL As New Text.StringBuilder("UPDATE MINETRA_ResultadoProcesos ")
                    scriptSQL.AppendLine()
                    ' Values are escaped and quoted as in Insert, and dates lose their time of
                    ' day; ModifyUser takes the current user's initials and ModifyDate comes from
                    ' GETDATE(), while Ownership and InsertDate keep their stored values.
                    scriptSQL.AppendFormat("SET ExecutionKey = '{0}', ProcessCode = '{1}', Caption = '{2}', Description = '{3}', AttachedFiles = '{4}', Data0 = '{5}', Data1 = '{6}', Data2 = '{7}', Data3 = '{8}', Data4 = '{9}', Data5 = '{10}', Data6 = '{11}', Data7 = '{12}', Data8 = '{13}', Data9 = '{14}', StartDate = '{15}', EndDate = '{16}', SuccessExecution = '{17}', ProjectId = '{18}', ModifyUser = '{19}', ModifyDate = GETDATE()", SqlText(EntityObject.ExecutionKey), SqlText(EntityObject.ProcessCode), SqlText(EntityObject.Caption), SqlText(EntityObject.Description), SqlText(EntityObject.AttachedFiles), SqlText(EntityObject.Data0), SqlText(EntityObject.Data1), SqlText(EntityObject.Data2), SqlText(EntityObject.Data3), SqlText(EntityObject.Data4), SqlText(EntityObject.Data5), SqlText(EntityObject.Data6), SqlText(EntityObject.Data7), SqlText(EntityObject.Data8), SqlText(EntityObject.Data9), Format(EntityObject.StartDate, "yyyy-MM-dd"), Format(EntityObject.EndDate, "yyyy-MM-dd"), If(EntityObject.SuccessExecution = True, 1, 0), EntityObject.ProjectId, [GLOBAL].gUsuario.Iniciales)
                    ' Id is an Integer, so this is a numeric filter, and an Id that matches no row
                    ' updates nothing without raising an error.
                    scriptSQL.AppendFormat(" WHERE Id = {0};", EntityObject.Id)

                    ' Returns whatever count ExecuteNonQuery reports for the batch.
                    Return DataAccess.SqlHelper.ExecuteNonQuery(scriptSQL.ToString, ConnectionString)
                End If
                ' Reached when the flag is not Yes as well as when the entity is null.
                Throw New Exception("Entity Object is null")
            Catch ex As Exception
                Dim mensaje As String = String.Format("No es posible Agregar el nuevo libro. Detalle: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Retorna un listado de campos / Valores correspondientes a los indicados en el objeto enviado
        ''' </summary>
        Private Function GetParameters(EntityObject As CLS_ResultadoProceso_Info) As List(Of Common.DataLayer.CLS_FieldValues)
            ' Builds the field list that Functions.InsertinBook and UpdateinBook receive, and each
            ' entry's type (Clave, Fecha, Texto, SiNo or Numero) travels with its value.
            Try
                Dim MyParams As New List(Of Common.DataLayer.CLS_FieldValues)
                ' An unset Date holds the type's minimum value, which falls before this threshold,
                ' so Date.Compare returns a negative number and the field is left out of the list.
                Dim dateDefault As Date = New Date(1900, 1, 1)
                ' A null entity fails at the first property access, and the Catch below reports
                ' it.
                With EntityObject
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("ExecutionKey", .ExecutionKey, ModEnums.FieldType.Clave))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("ProcessCode", .ProcessCode, ModEnums.FieldType.Clave))

                    ' StartDate and EndDate are sent only when they are on or after the threshold,
                    ' and CStr formats them using the current culture.
                    If Date.Compare(.StartDate, dateDefault) >= 0 Then MyParams.Add(New Common.DataLayer.CLS_FieldValues("StartDate", CStr(.StartDate), ModEnums.FieldType.Fecha))
                    If Date.Compare(.EndDate, dateDefault) >= 0 Then MyParams.Add(New Common.DataLayer.CLS_FieldValues("EndDate", CStr(.EndDate), ModEnums.FieldType.Fecha))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Caption", .Caption, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                    ' CStr of a Boolean yields "True" or "False".
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("SuccessExecution", CStr(.SuccessExecution), ModEnums.FieldType.SiNo))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("AttachedFiles", .AttachedFiles, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data0", .Data0, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data1", .Data1, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data2", .Data2, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data3", .Data3, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data4", .Data4, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data5", .Data5, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data6", .Data6, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data7", .Data7, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data8", .Data8, ModEnums.FieldType.Texto))
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("Data9", .Data9, ModEnums.FieldType.Texto))
                    ' ProjectId is always sent, so an unset ProjectId goes out as "0".
                    MyParams.Add(New Common.DataLayer.CLS_FieldValues("ProjectId", CStr(.ProjectId), ModEnums.FieldType.Numero))
                End With
                Return MyParams
            Catch ex As Exception
                Throw New Exception(String.Format("Error creando lista de parámetros; Método GetParameters; Detail:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Retorna un listado de campos / Valores correspondientes a los indicados en el objeto enviado
        ''' </summary>
        Private Function GetParametersDetail(Details As List(Of CLS_ResultadoProceso_Info.CLS_FieldRelation_Info)) As List(Of List(Of Common.DataLayer.CLS_FieldValues))
            ' Produces one field list per detail, in FieldsRelations order; a null or empty input
            ' returns an empty outer list.
            Try
                Dim DefaultDetailValue As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                If Details IsNot Nothing AndAlso Details.Count > 0 Then

                    DefaultDetailValue = New List(Of List(Of Common.DataLayer.CLS_FieldValues))

                    For Each det In Details
                        ' Overload resolution picks the single-detail version because det is a
                        ' CLS_FieldRelation_Info, not a list.
                        DefaultDetailValue.Add(GetParametersDetail(det))
                    Next
                End If
                Return DefaultDetailValue
            Catch ex As Exception
                Throw New Exception(String.Format("Error creando lista de parámetros de detalle; Method:GetParametersDetail; Detail:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Builds the value list for one detail. Its field names carry the Det prefix, as in the
        ''' direct INSERT.
        ''' </summary>
        Private Function GetParametersDetail(Detail As CLS_ResultadoProceso_Info.CLS_FieldRelation_Info) As List(Of Common.DataLayer.CLS_FieldValues)
            ' A null Detail fails at the first property access and is reported through the Catch
            ' below.
            Try
                Dim DefaultDetailValue As New List(Of Common.DataLayer.CLS_FieldValues)
                With Detail
                    ' The detail's Id is not part of the list; only the key and the twenty data
                    ' fields are sent.
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetExecutionKey", .DetExecutionKey, ModEnums.FieldType.Clave))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData0", .DetData0, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData1", .DetData1, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData2", .DetData2, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData3", .DetData3, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData4", .DetData4, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData5", .DetData5, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData6", .DetData6, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData7", .DetData7, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData8", .DetData8, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData9", .DetData9, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData10", .DetData10, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData11", .DetData11, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData12", .DetData12, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData13", .DetData13, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData14", .DetData14, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData15", .DetData15, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData16", .DetData16, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData17", .DetData17, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData18", .DetData18, ModEnums.FieldType.Texto))
                    DefaultDetailValue.Add(New Common.DataLayer.CLS_FieldValues("DetData19", .DetData19, ModEnums.FieldType.Texto))
                End With
                Return DefaultDetailValue
            Catch ex As Exception
                Throw New Exception(String.Format("Error creando lista de parámetros de detalle; Method:GetParametersDetail; Detail:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Retorna un objeto CLS_FieldRelation_Info con la información de un objeto de tabla relacionada
        ''' </summary>
        Private Function GetEntityObjectDetail(row As Data.DataRow) As CLS_ResultadoProceso_Info.CLS_FieldRelation_Info
            ' Maps one detail DataRow; a null row returns Nothing, and any DBNull column leaves
            ' the property at its default value.
            Try
                If row Is Nothing Then Return Nothing
                Dim Det As New CLS_ResultadoProceso_Info.CLS_FieldRelation_Info
                With Det
                    ' Every column read here must exist in the row, and the ProcessId link column
                    ' is not copied onto the detail.
                    If Not IsDBNull(row("Id")) Then .Id = CInt(row("Id"))
                    ' ToString also renders non-text columns, so a numeric 5 becomes "5".
                    If Not IsDBNull(row("DetExecutionKey")) Then .DetExecutionKey = row("DetExecutionKey").ToString
                    If Not IsDBNull(row("DetData0")) Then .DetData0 = row("DetData0").ToString
                    If Not IsDBNull(row("DetData1")) Then .DetData1 = row("DetData1").ToString
                    If Not IsDBNull(row("DetData2")) Then .DetData2 = row("DetData2").ToString
                    If Not IsDBNull(row("DetData3")) Then .DetData3 = row("DetData3").ToString
                    If Not IsDBNull(row("DetData4")) Then .DetData4 = row("DetData4").ToString
                    If Not IsDBNull(row("DetData5")) Then .DetData5 = row("DetData5").ToString
                    If Not IsDBNull(row("DetData6")) Then .DetData6 = row("DetData6").ToString
                    If Not IsDBNull(row("DetData7")) Then .DetData7 = row("DetData7").ToString
                    If Not IsDBNull(row("DetData8")) Then .DetData8 = row("DetData8").ToString
                    If Not IsDBNull(row("DetData9")) Then .DetData9 = row("DetData9").ToString
                    If Not IsDBNull(row("DetData10")) Then .DetData10 = row("DetData10").ToString
                    If Not IsDBNull(row("DetData11")) Then .DetData11 = row("DetData11").ToString
                    If Not IsDBNull(row("DetData12")) Then .DetData12 = row("DetData12").ToString
                    If Not IsDBNull(row("DetData13")) Then .DetData13 = row("DetData13").ToString
                    If Not IsDBNull(row("DetData14")) Then .DetData14 = row("DetData14").ToString
                    If Not IsDBNull(row("DetData15")) Then .DetData15 = row("DetData15").ToString
                    If Not IsDBNull(row("DetData16")) Then .DetData16 = row("DetData16").ToString
                    If Not IsDBNull(row("DetData17")) Then .DetData17 = row("DetData17").ToString
                    If Not IsDBNull(row("DetData18")) Then .DetData18 = row("DetData18").ToString
                    If Not IsDBNull(row("DetData19")) Then .DetData19 = row("DetData19").ToString
                End With
                Return Det
            Catch ex As Exception
                Throw New Exception(String.Format("Error obteniendo la entidad de datos del detalle;Detail:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Duplica las comillas simples de un texto que se incluye en una sentencia SQL
        ''' </summary>
        Private Shared Function SqlText(value As String) As String
            ' A null input stays null, and String.Format later writes it as an empty string inside
            ' the quotes.
            If value Is Nothing Then Return Nothing
            ' Doubling quotes keeps a value inside its SQL string literal, so it's becomes it''s.
            Return value.Replace("'", "''")
        End Function

#End Region

    End Class
End Namespace
