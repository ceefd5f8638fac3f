' Reads and writes capture configurations (CLS_PolicyConfigInfo) stored in the table mapped to the
' "dbCONF_CAPTURAS" book, and builds help tables for choosing configurations and their documents.
' Every query first resolves the physical header table through Functions.GetHeaderTableName, then
' runs through SqlHelper with the instance's ConnectionString, which the constructor copies from
' CONFIG. Read methods turn each row into an object through FillPolicyInfo. GetNextGroupFolio
' raises a configuration's folio counter on the server, while Insert and Update hand field/value
' lists to Functions.InsertinBook and Functions.UpdateinBook. GetGroupHelpDocuments relies on
' GetIdCapturaField and GetGroupField to decide which columns its document query selects, and
' methods with a Try block log failures to the console and rethrow them with a combined message.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' Clase para manejar las configuraciones de captura en la BD 
    ''' </summary>
    Public Class CLS_PolicyDAL
#Region "Constantes"

        ''' <summary>
        ''' Constante que representa el nombre del Libro
        ''' </summary>
        Public Const BookName As String = "dbCONF_CAPTURAS"

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Recupera o establece la cadena de conexion con la BD
        ''' </summary>
        Public Property ConnectionString As String

#End Region

#Region "Constructores"

        ''' <summary>
        ''' Constructor de la clase que inicializa los alores de la cadena de conexion a la BD
        ''' </summary>
        Public Sub New()
            'Se inicializan los parametro de la clase.
            If CONFIG IsNot Nothing Then
                ' ConnectionString stays Nothing when CONFIG is missing or holds an empty string;
                ' because the property is public, a caller can assign it after construction and
                ' before calling any query method.
                If Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
            End If
        End Sub

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Obtener listado de polizas
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllConfigurations() As List(Of CLS_PolicyConfigInfo)
            Try
                Dim HeadertableName As String = Functions.GetHeaderTableName(BookName, ConnectionString)

                ' An empty name means the book has no mapped header table; that case throws below,
                ' and the Catch then wraps it, so the caller sees both messages joined.
                If Not String.IsNullOrEmpty(HeadertableName) Then
                    ' SELECT * is used because FillPolicyInfo reads every CLS_PolicyConfigInfo
                    ' column by name from the returned row.
                    Dim Query As String = String.Format("SELECT * FROM {0}", HeadertableName)

                    Dim PolicyTable As DataTable = SqlHelper.ExecuteDatatable(Query, ConnectionString)

                    Dim listReturn As New List(Of CLS_PolicyConfigInfo)
                    ' With no rows, or a Nothing table, the method returns an empty list rather
                    ' than Nothing.
                    If PolicyTable IsNot Nothing AndAlso PolicyTable.Rows.Count > 0 Then
                        For Each dtRow As DataRow In PolicyTable.Rows
                            ' A row that FillPolicyInfo cannot convert throws and aborts the whole
                            ' list, so no partial result is returned.
                            listReturn.Add(FillPolicyInfo(dtRow))
                        Next
                    End If

                    Return listReturn
                Else
                    Throw New Exception(String.Format("No se encontró alguna tabla de encabezados asignada al libro: {0}", BookName))
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente erro al solicitar datos de la tabla <dbCONF_Capturas>.PolicyDAL.GetAllConfigurations() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function


        ''' <summary>
        ''' Obtiene un objeto PolicyInfo a partir del Id
        ''' </summary>
        ''' <param name="ConfigId">Identificador de la configuración</param>
        ''' <returns>Objeto PolicyInfo</returns>
        Public Function GetPolicyInfo(ByVal ConfigId As Integer) As CLS_PolicyConfigInfo
            ' Stays Nothing when no row matches the Id, so callers must test for Nothing; query or
            ' conversion errors throw instead.
            Dim PolicyInfo As CLS_PolicyConfigInfo = Nothing
            Try

                Dim ConfigTable As String = Functions.GetHeaderTableName(BookName, ConnectionString)

                ' ConfigId is an Integer, so formatting it straight into the SQL yields only
                ' digits: 7 produces "WHERE Id=7".
                Dim Query As String = String.Format("SELECT * FROM {0} WHERE Id={1}", ConfigTable, ConfigId)

                Dim ResultDt As DataTable = SqlHelper.ExecuteDatatable(Query, ConnectionString)
                If ResultDt IsNot Nothing AndAlso ResultDt.Rows.Count > 0 Then
                    ' If several rows match, only the first one returned is used.
                    PolicyInfo = FillPolicyInfo(ResultDt.Rows(0))
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente error al solicitar datos de la tabla <dbCONF_Capturas>.PolicyDAL.GetBookNumber() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return PolicyInfo
        End Function

        ''' <summary>
        ''' Obtiene un objeto PolicyInfo a partir del Id
        ''' </summary>
        ''' <param name="Code">Identificador de la configuración</param>
        ''' <returns>Objeto PolicyInfo</returns>
        Public Function GetPolicyInfo(ByVal Code As String) As CLS_PolicyConfigInfo
            Dim PolicyInfo As CLS_PolicyConfigInfo = Nothing
            Try

                Dim ConfigTable As String = Functions.GetHeaderTableName(BookName, ConnectionString)

                ' A Nothing Code is treated as an empty string, and each single quote is doubled
                ' so the value stays inside the SQL literal: A'B becomes 'A''B'. The column name
                ' comes from NameOf, giving "Code".
                Dim Query As String = String.Format("SELECT * FROM {0} WHERE {1}='{2}'", ConfigTable, NameOf(CLS_PolicyConfigInfo.Code), If(Code, String.Empty).Replace("'", "''"))

                Dim ResultDt As DataTable = SqlHelper.ExecuteDatatable(Query, ConnectionString)
                If ResultDt IsNot Nothing AndAlso ResultDt.Rows.Count > 0 Then
                    ' As in the Integer overload, only the first matching row is converted and no
                    ' match leaves the result Nothing.
                    PolicyInfo = FillPolicyInfo(ResultDt.Rows(0))
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente error al solicitar datos de la tabla <dbCONF_Capturas>.PolicyDAL.GetBookNumber() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return PolicyInfo
        End Function

        ''' <summary>
        ''' Llena un objeto PolicyInfo a partir de una fila de datos
        ''' </summary>
        ''' <param name="PolicyRow">Fila con la informacion de la configuracion</param>
        ''' <returns>Objeto PolicyInfo</returns>
        Private Function FillPolicyInfo(ByVal PolicyRow As DataRow) As CLS_PolicyConfigInfo
            ' Columns are looked up by the NameOf property names, so the table must contain a
            ' column named exactly after each property; a missing column throws, and the Catch
            ' rewraps it.
            Try
                If PolicyRow IsNot Nothing Then
                    Dim PolicyInfo As New CLS_PolicyConfigInfo

                    ' Nullable numeric columns are checked with IsDBNull first; when a column is
                    ' null the property keeps whatever value the new object starts with.
                    If Not IsDBNull(PolicyRow(NameOf(CLS_PolicyConfigInfo.ActualFolio))) Then PolicyInfo.ActualFolio = CLng(PolicyRow(NameOf(CLS_PolicyConfigInfo.ActualFolio)))
                    If Not IsDBNull(PolicyRow(NameOf(CLS_PolicyConfigInfo.BookId))) Then PolicyInfo.BookId = CInt(PolicyRow(NameOf(CLS_PolicyConfigInfo.BookId)))
                    If Not IsDBNull(PolicyRow(NameOf(CLS_PolicyConfigInfo.Id))) Then PolicyInfo.Id = CInt(PolicyRow(NameOf(CLS_PolicyConfigInfo.Id)))
                    ' Code and Name go through ToString, so a DBNull there becomes an empty string
                    ' instead of raising an error.
                    PolicyInfo.Code = PolicyRow(NameOf(CLS_PolicyConfigInfo.Code)).ToString
                    PolicyInfo.Name = PolicyRow(NameOf(CLS_PolicyConfigInfo.Name)).ToString
                    ' Status is compared case-insensitively, so "A" or "a" marks the configuration
                    ' active; any other value leaves Status at the object's initial value.
                    If String.Compare(CStr(PolicyRow(NameOf(CLS_PolicyConfigInfo.Status))), "A", True) = 0 Then PolicyInfo.Status = CLS_PolicyConfigInfo.eStatus.activo
                    If Not IsDBNull(PolicyRow(NameOf(CLS_PolicyConfigInfo.TemplateId))) Then PolicyInfo.TemplateId = CInt(PolicyRow(NameOf(CLS_PolicyConfigInfo.TemplateId)))
                    If Not IsDBNull(PolicyRow(NameOf(CLS_PolicyConfigInfo.AccountingSystemId))) Then PolicyInfo.AccountingSystemId = CInt(PolicyRow(NameOf(CLS_PolicyConfigInfo.AccountingSystemId)))

                    Return PolicyInfo
                End If

                ' Reached only for a Nothing row; the Catch then wraps this message like any other
                ' failure.
                Throw New Exception("Fila de registro no válida")
            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente error al solicitar datos de la tabla <dbCONF_Capturas>.PolicyDAL.GetBookNumber() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function


        ''' <summary>
        ''' Obtiene la tabla de ayuda simple
        ''' </summary>
        ''' <returns>DataTable simple de datos para el helper</returns>
        ''' <remarks></remarks>
        Public Function GetSimpleHelpTable() As DataTable
            Try
                Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, ConnectionString)

                ' Only rows whose Status is 'A' are offered, the same "A"/"I" encoding that Insert
                ' and Update write and FillPolicyInfo reads back.
                Dim Query As String = String.Format("SELECT {0}, {1} FROM {2} WHERE Status='A' ", NameOf(CLS_PolicyConfigInfo.Id), NameOf(CLS_PolicyConfigInfo.Name), HeaderTable)

                Return SqlHelper.ExecuteDatatable(Query, ConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente error al obtener la tabla de ayuda para la configuraciones de captura. CLS_PolicyDAL.GetSimpleHelpTable() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Obtiene la siguiente ActualFolio de la configuracion
        ''' </summary>
        ''' <param name="ConfigurationId">Identificador de la configuracion</param>
        ''' <returns>Resultado</returns>
        Public Function GetNextGroupFolio(ByVal ConfigurationId As Integer) As Integer
            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, ConnectionString)

                ' The batch runs three statements in one round trip: the increment, a read of the
                ' new ActualFolio, which is returned, and a counter read.
                Dim Query As New System.Text.StringBuilder()
                Query.AppendLine()
                ' The counter is raised by one in the database before it is read back: a stored
                ' ActualFolio of 41 becomes 42, and 42 is the value the method returns.
                Query.AppendLine(String.Format("UPDATE {1} SET {0} = {0} + 1 WHERE Id={2}", NameOf(CLS_PolicyConfigInfo.ActualFolio), HeaderTableName, ConfigurationId))
                Query.AppendLine(String.Format("SELECT {1} FROM {0} WHERE Id={2}", HeaderTableName, NameOf(CLS_PolicyConfigInfo.ActualFolio), ConfigurationId))
                Query.AppendLine("SELECT dbo.FUNC_OBTENER_CONTADOR('FP')")

                Return CInt(SqlHelper.ExecuteScalar(Query.ToString, ConnectionString))

            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió el siguiente erro al solicitar datos de la tabla <dbCONF_Capturas>.PolicyDAL.GetAllConfigurations() And {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Inserta un grupo de folios en la tabla de configuraciones de capturas
        ''' </summary>
        ''' <param name="PolicyConfigInfo">Grupo con la informacion de la configuracion</param>
        ''' <returns></returns>
        Public Function Insert(ByVal PolicyConfigInfo As CLS_PolicyConfigInfo) As Integer
            'Formammos los valores para guardar
            Dim RecordList As New List(Of CLS_FieldValues)
            ' Every value is converted to a string with CStr and tagged with a ModEnums.FieldType;
            ' Id is not in the list, so the new record's key comes from Functions.InsertinBook.
            With PolicyConfigInfo
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.ActualFolio), CStr(.ActualFolio), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.BookId), CStr(.BookId), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Code), .Code, ModEnums.FieldType.Clave))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Name), .Name, ModEnums.FieldType.Texto))
                ' Status is stored as "A" for activo and "I" for every other enum value, matching
                ' the check in FillPolicyInfo and GetSimpleHelpTable.
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Status), If(.Status = CLS_PolicyConfigInfo.eStatus.activo, "A", "I"), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.TemplateId), CStr(.TemplateId), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.AccountingSystemId), CStr(.AccountingSystemId), ModEnums.FieldType.Numero))
            End With

            'guardamos el nuevo grupo de folios
            Dim NewPolicyConfigInfoId As Integer = Functions.InsertinBook(BookName, RecordList, Nothing)
            ' The returned value is whatever Functions.InsertinBook reports for the new record,
            ' passed on without checking.
            Return NewPolicyConfigInfoId
        End Function

        ''' <summary>
        ''' Edita un registro de la tabla de polizas
        ''' </summary>
        ''' <param name="PolicyConfigInfo">Objeto con la informacion de la configuracion a guardar</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Update(ByVal PolicyConfigInfo As CLS_PolicyConfigInfo) As Long
            'Formammos los valores para guardar
            Dim RecordList As New List(Of CLS_FieldValues)
            ' Carries the same fields as Insert plus Id, so a record read, edited and saved keeps
            ' every column this class maps.
            With PolicyConfigInfo
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.ActualFolio), CStr(.ActualFolio), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.BookId), CStr(.BookId), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Code), .Code, ModEnums.FieldType.Clave))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Name), .Name, ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Status), If(.Status = CLS_PolicyConfigInfo.eStatus.activo, "A", "I"), ModEnums.FieldType.Texto))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.TemplateId), CStr(.TemplateId), ModEnums.FieldType.Texto))
                ' Id is sent both as a field and, through Math.Abs, as the record key passed to
                ' UpdateinBook, so an Id of -5 targets record 5.
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.Id), CStr(.Id), ModEnums.FieldType.Numero))
                RecordList.Add(New CLS_FieldValues(NameOf(CLS_PolicyConfigInfo.AccountingSystemId), CStr(.AccountingSystemId), ModEnums.FieldType.Numero))
            End With

            'Actualizamos el registro de la Configuración
            Dim PolicyConfigInfoId As Long = Functions.UpdateinBook(BookName, RecordList, Nothing, CLng(Math.Abs(PolicyConfigInfo.Id)))
            Return PolicyConfigInfoId
        End Function

        ''' <summary>
        ''' Obtiene el documento general de ayuda para el grupo de polizas
        ''' </summary>
        ''' <param name="PolicyConfigInfo">Configuracion del grupo de polizas</param>
        ''' <param name="PolicyFieldList">Lista de campos de la configuracion</param>
        ''' <returns>Tabla de datos de los documentos de ayuda</returns>
        Public Function GetGroupHelpDocuments(ByVal PolicyConfigInfo As CLS_PolicyConfigInfo, ByVal PolicyFieldList As List(Of CLS_PolicyFieldConfigInfo)) As DataTable

            Dim GroupTable As DataTable = Nothing

            Try
                ' Both the capture-Id field and the group field are required; if either is absent
                ' the method throws before building any query.
                Dim IdCapturaField As CLS_PolicyFieldConfigInfo = GetIdCapturaField(PolicyFieldList)

                If IdCapturaField Is Nothing Then Throw New Exception("No se configuró el campo de captura RecordId, no se cargaron los documentos de ayuda")
                Dim CodeField As String = IdCapturaField.FieldName

                Dim GroupField As CLS_PolicyFieldConfigInfo = GetGroupField(PolicyFieldList)

                If GroupField Is Nothing Then Throw New Exception("No se configuró un campo de grupo, no se cargaron los documentos de ayuda")

                Dim GroupName As String = GroupField.FieldName

                Dim Field1 As String = String.Empty
                Dim Field2 As String = String.Empty
                Dim Field3 As String = String.Empty
                ' Counts only fields that qualify below, so it decides which of the three column
                ' slots the next qualifying field fills.
                Dim CounterInt As Integer = 0

                If PolicyFieldList IsNot Nothing AndAlso PolicyFieldList.Count > 0 Then
                    For Each FieldConfig As CLS_PolicyFieldConfigInfo In PolicyFieldList
                        ' Only fields of section type "E" (case-insensitive) that are neither the
                        ' capture-Id nor the group field are taken, up to three in list order:
                        ' [IdCaptura, Group, E:A, D:X, E:B, E:C, E:D] gives Field1=A, Field2=B,
                        ' Field3=C, and D is ignored.
                        If String.Compare(FieldConfig.SectionType, "E", True) = 0 AndAlso Not FieldConfig.IsIdCaptura AndAlso Not FieldConfig.IsGroup Then
                            If CounterInt = 0 Then
                                Field1 = FieldConfig.FieldName
                            End If

                            If CounterInt = 1 Then
                                Field2 = FieldConfig.FieldName
                            End If

                            If CounterInt = 2 Then
                                Field3 = FieldConfig.FieldName
                            End If

                            CounterInt += 1
                        End If
                    Next
                End If

                ' The header table here is resolved from the configuration's BookId, the book
                ' whose records the documents refer to, not from this class's BookName.
                Dim eBookHeaderTable As String = Functions.GetHeaderTableName(PolicyConfigInfo.BookId, ConnectionString)

                Dim tmpSelect As Text.StringBuilder
                tmpSelect = New Text.StringBuilder
                tmpSelect.Append(String.Format("SELECT DISTINCT {0}", GroupName))
                ' Empty slots add nothing, so with fewer qualifying fields the select list just
                ' shortens: only A gives "SELECT DISTINCT Group,A".
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field1), String.Format(",{0}", Field1), String.Empty))
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field2), String.Format(",{0}", Field2), String.Empty))
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field3), String.Format(",{0}", Field3), String.Empty))

                ' The first half joins the book's header table to cfgDocumentos where the
                ' capture-Id column equals doc.CODIGO and the document belongs to this
                ' configuration's Id.
                tmpSelect.Append(String.Format(" FROM {0} WITH(NOLOCK) INNER JOIN cfgDocumentos doc WITH(NOLOCK) ON {0}.{1}=doc.CODIGO WHERE doc.CONFIG_CAPTURAS_ID={2} ", eBookHeaderTable, CodeField, PolicyConfigInfo.Id))

                ' The second half adds this configuration's documents whose capture-Id column is
                ' empty, taking the group column from doc. Both halves append the same optional
                ' fields, so their column counts match, and UNION drops rows repeated across them.
                tmpSelect.Append(String.Format("UNION SELECT DISTINCT doc.{0}", GroupName))
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field1), String.Format(",{0}", Field1), String.Empty))
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field2), String.Format(",{0}", Field2), String.Empty))
                tmpSelect.Append(IIf(Not String.IsNullOrEmpty(Field3), String.Format(",{0}", Field3), String.Empty))

                tmpSelect.Append(String.Format(" FROM cfgDocumentos doc WITH(NOLOCK) WHERE doc.{0}='' AND CONFIG_CAPTURAS_ID={1} ", CodeField, PolicyConfigInfo.Id))

                GroupTable = SqlHelper.ExecuteDatatable(tmpSelect.ToString, ConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("Ocurrió un error al consultar la tabla de Documenos <cfgDocumentos.GetGroupHelpDocuments>() Error: {0} ", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Returns the query result; every failure path throws, so the Nothing set above is
            ' returned only if SqlHelper itself yields Nothing.
            Return GroupTable
        End Function

        ''' <summary>
        ''' Returns the first field flagged IsIdCaptura in list order, or Nothing for a Nothing or
        ''' empty list or when no field is flagged; later flagged fields are ignored.
        ''' </summary>
        Public Function GetIdCapturaField(ByVal PolicyFieldList As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim IdCapturaField As CLS_PolicyFieldConfigInfo = Nothing

            If PolicyFieldList IsNot Nothing AndAlso PolicyFieldList.Count > 0 Then
                For Each PField As CLS_PolicyFieldConfigInfo In PolicyFieldList
                    If PField.IsIdCaptura Then
                        IdCapturaField = PField
                        Exit For
                    End If
                Next
            End If

            Return IdCapturaField
        End Function

        ''' <summary>
        ''' Returns the first field flagged IsGroup in list order, or Nothing for a Nothing or empty
        ''' list or when no field is flagged.
        ''' </summary>
        Public Function GetGroupField(ByVal PolicyFieldList As List(Of CLS_PolicyFieldConfigInfo)) As CLS_PolicyFieldConfigInfo
            Dim GroupField As CLS_PolicyFieldConfigInfo = Nothing

            If PolicyFieldList IsNot Nothing AndAlso PolicyFieldList.Count > 0 Then
                For Each PField As CLS_PolicyFieldConfigInfo In PolicyFieldList
                    If PField.IsGroup Then
                        GroupField = PField
                        Exit For
                    End If
                Next
            End If

            Return GroupField
        End Function

#End Region

    End Class

End Namespace
