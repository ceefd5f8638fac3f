' Reads, writes and soft-deletes integrator configuration records. They live in a header table
' whose name is looked up at run time from the catalog for the book "eIntegratorConfig". Each read
' resolves that table through CLS_MAESTRA, queries it with SqlHelper, maps the first row with
' DMToEO, and then attaches pages and subsets loaded by their own DAL classes from the record's
' Key. Writes go the other way: EOTODM or a short hand-built list turns the entity into typed
' field/value pairs, which Functions.InsertinBook or UpdateinBook persist. Every call passes the
' instance's ConnectionString on to each helper it creates, so it must be set before any method
' runs. Delete keeps the row and rewrites its key column to the negative of the Id.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_IntegratorConfig_DAL
    ''' <summary>
    ''' Book identifier used both to ask the catalog for the header table name and to tell the
    ''' insert/update helpers which book they are writing to.
    ''' </summary>
    Public Const BookName As String = "eIntegratorConfig"
    ''' <summary>
    ''' Shared by every method and copied into each helper object created here, so changing it
    ''' redirects all later reads and writes.
    ''' </summary>
    Public Property ConnectionString As String

    Public Sub New()
        ' The global system connection string is copied only when the config object exists and the
        ' string is non-empty; otherwise ConnectionString stays Nothing until a caller assigns it.
        If PROCNASA.[GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
            ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Looks a record up by its numeric key column and returns Nothing when no row matches. If
    ''' several rows match, only the first is used. Any failure, including a missing header table,
    ''' is rethrown as a new Exception whose message embeds the original one.
    ''' </summary>
    Public Function GetIntegratorConfig(Id As Integer) As CLS_IntegratorConfig_Info
        Dim EntityObject As CLS_IntegratorConfig_Info
        Try
            'Obtengo El Nombre de La Tabla
            Dim Catalog As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            ' The header table name is resolved on every call rather than cached, so each read
            ' costs one extra catalog lookup.
            Dim HeaderTable As String = Catalog.GetHeaderTableName(BookName)

            'Si la Tabla Header No Existe Lanzo Una Excepcion
            If String.IsNullOrWhiteSpace(HeaderTable) Then Throw New Exception(String.Format(Consts.ErrorLoadingHeaderTable, BookName))

            'Creo Un Objeto DataTable y lleno el Objeto
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from [{0}] where CVE_INTEGRADOR_CFG = {1}", HeaderTable, Id), Me.ConnectionString)

            'si el Objeto dt contiene al menos una fila continuo
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                'Convesrion De la DataRow a al Objeto
                EntityObject = DMToEO(dt.Rows(0))

                'Agrego las Paginas y los Subconjuntos Al Objeto
                EntityObject.Pages = New CLS_IntegratorPage_DAL With {.ConnectionString = Me.ConnectionString}.GetPages(EntityObject.Key)
                ' Pages and subsets are fetched with the string Key (read from the FieldDataClass
                ' column), not with the numeric Id, so both child lookups depend on that column
                ' being filled.
                EntityObject.Subsets = New CLS_IntegratorSubset_DAL With {.ConnectionString = Me.ConnectionString}.GetSubsets(EntityObject.Key)

                'Retorno el Objeto
                Return EntityObject
            Else
                'Si no hay filas entonces retorno un valor Nulo
                Return Nothing
            End If

        Catch ex As Exception 'Si Ocurre un error recojo la excepcion
            'Lanzo un Mensaje de Error
            Throw New Exception(String.Format("Ha ocurrido el Siguiente Error a Obtener la Key del proceso <br> {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the Id overload, but the match is on CLAVE_INTEGRADOR. A Nothing key is treated
    ''' as an empty string, and single quotes are doubled before being placed in the literal, so
    ''' O'Brien becomes O''Brien.
    ''' </summary>
    Public Function GetIntegratorConfig(ConfigurationKey As String) As CLS_IntegratorConfig_Info
        Dim EntityObject As CLS_IntegratorConfig_Info
        Try
            'Obtengo El Nombre de La Tabla
            Dim Catalog As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            ' The header table is resolved again here for the same reason as in the Id overload.
            Dim HeaderTable As String = Catalog.GetHeaderTableName(BookName)

            'Si la Tabla Header No Existe Lanzo Una Excepcion
            If String.IsNullOrWhiteSpace(HeaderTable) Then Throw New Exception(String.Format(Consts.ErrorLoadingHeaderTable, BookName))

            'Creo Un Objeto DataTable y lleno el Objeto
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from [{0}] where CLAVE_INTEGRADOR = '{1}'", HeaderTable, If(ConfigurationKey, "").Replace("'", "''")), Me.ConnectionString)

            'si el Objeto dt contiene al menos una fila continuo
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                'Convesrion De la DataRow a al Objeto
                EntityObject = DMToEO(dt.Rows(0))

                'Agrego las Paginas y los Subconjuntos Al Objeto
                EntityObject.Pages = New CLS_IntegratorPage_DAL With {.ConnectionString = Me.ConnectionString}.GetPages(EntityObject.Key)
                ' As in the Id overload, the child collections are loaded by Key once the header
                ' row has been mapped.
                EntityObject.Subsets = New CLS_IntegratorSubset_DAL With {.ConnectionString = Me.ConnectionString}.GetSubsets(EntityObject.Key)

                'Retorno el Objeto
                Return EntityObject
            Else
                'Si no hay filas entonces retorno un valor Nulo
                Return Nothing
            End If

        Catch ex As Exception 'Si Ocurre un error recojo la excepcion
            'Lanzo un Mensaje de Error
            Throw New Exception(String.Format("Ha ocurrido el Siguiente Error a Obtener la Key del proceso <br> {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Resolves a configuration key to its numeric Id. When no row matches, Return Nothing in an
    ''' Integer function yields 0, so callers see 0 for a missing key.
    ''' </summary>
    Public Function GetId(ConfigurationKey As String) As Integer
        Try
            'Obtengo El Nombre de La Tabla
            Dim Catalog As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim HeaderTable As String = Catalog.GetHeaderTableName(BookName)

            'Si la Tabla Header No Existe Lanzo Una Excepcion
            If String.IsNullOrWhiteSpace(HeaderTable) Then Throw New Exception(String.Format(Consts.ErrorLoadingHeaderTable, BookName))

            'Creo Un Objeto DataTable y lleno el Objeto
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from [{0}] where CLAVE_INTEGRADOR = '{1}'", HeaderTable, If(ConfigurationKey, "").Replace("'", "''")), Me.ConnectionString)

            'si el Objeto dt contiene al menos una fila continuo
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' The cell goes through ToString before CInt. A DBNull cell therefore becomes an
                ' empty string, and CInt fails on it, which lands in the catch below.
                Return CInt(dt.Rows(0)(Consts.FieldDataKey).ToString)
            Else
                'Si no hay filas entonces retorno cero
                Return Nothing
            End If

        Catch ex As Exception 'Si Ocurre un error recojo la excepcion
            'Lanzo un Mensaje de Error
            Throw New Exception(String.Format("Ha ocurrido el Siguiente Error a Obtener la Key del proceso <br> {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Maps one header row onto a new entity. A Nothing row gives Nothing. Each property is set
    ''' only when its cell is not DBNull, so null columns leave the entity's default values. Every
    ''' column read without a Contains check must exist in the row, or the indexer throws.
    ''' </summary>
    Private Function DMToEO(dr As DataRow) As CLS_IntegratorConfig_Info
        Try
            'Creo una Nueva Intancia del Objeto Destino
            'que es de El mismo Tipo de la Propiedad
            Dim EO As CLS_IntegratorConfig_Info
            'Verifico que no Sea Nulo pues de ser así no Hay que Hacer
            If dr Is Nothing Then Return Nothing
            'Procedo a Mapear el Objeto
            EO = New CLS_IntegratorConfig_Info
            ' Inside the With block each cell is read twice, once for the DBNull test and once for
            ' the conversion.
            With EO

                ' The key column fills Id, while the FieldDataClass column fills the string Key;
                ' the names cross over.
                If Not IsDBNull(dr(Consts.FieldDataKey)) Then
                    .Id = CInt(dr(Consts.FieldDataKey))
                End If

                If Not IsDBNull(dr(Consts.FieldDataClass)) Then
                    .Key = CStr(dr(Consts.FieldDataClass))
                End If

                If Not IsDBNull(dr(Consts.FieldDataName)) Then
                    .Name = CStr(dr(Consts.FieldDataName))
                End If

                If Not IsDBNull(dr(Consts.FieldDataDescription)) Then
                    .Description = CStr(dr(Consts.FieldDataDescription))
                End If

                If Not IsDBNull(dr(Consts.FieldDataEmailButton)) Then
                    ' CBool accepts numeric or boolean cells, so a stored 1 gives True and 0 gives
                    ' False.
                    .ShowEmailButton = CBool(dr(Consts.FieldDataEmailButton))
                End If

                If Not IsDBNull(dr(Consts.FieldDataNumSummary)) Then
                    .SummaryTypeNum = CBool(dr(Consts.FieldDataNumSummary))
                End If

                If Not IsDBNull(dr(Consts.FieldDataUseSchedule)) Then
                    .UseSchedule = CBool(dr(Consts.FieldDataUseSchedule))
                End If

                If Not IsDBNull(dr(Consts.FieldDataBookName)) Then
                    .BookName = CStr(dr(Consts.FieldDataBookName))
                End If

                If Not IsDBNull(dr(Consts.FieldDataViewKey)) Then
                    .ViewKey = CStr(dr(Consts.FieldDataViewKey))
                End If

                If Not IsDBNull(dr(Consts.FieldDataScheduleKey)) Then
                    .ScheduleKey = CStr(dr(Consts.FieldDataScheduleKey))
                End If

                If Not IsDBNull(dr(Consts.FieldDataAddProcessId)) Then
                    .AddProcessId = CInt(dr(Consts.FieldDataAddProcessId))
                End If

                If Not IsDBNull(dr(Consts.FieldDataEditProcessId)) Then
                    .EditProcessId = CInt(dr(Consts.FieldDataEditProcessId))
                End If

                If Not IsDBNull(dr(Consts.FieldDataDeleteProcessId)) Then
                    .DeleteProcessId = CInt(dr(Consts.FieldDataDeleteProcessId))
                End If

                If Not IsDBNull(dr(Consts.FieldDataRefreshTime)) Then
                    .RefreshDataTime = CInt(dr(Consts.FieldDataRefreshTime))
                End If
                ' This column alone is checked with Columns.Contains, so tables without it still
                ' map, and AllowUsercustomization then keeps its default of False.
                If dr.Table.Columns.Contains(Consts.FieldDataAllowUserCustomization) AndAlso Not IsDBNull(dr(Consts.FieldDataAllowUserCustomization)) Then
                    .AllowUsercustomization = CBool(dr(Consts.FieldDataAllowUserCustomization))
                End If

            End With

            Return EO

        Catch ex As Exception
            ' Only the inner message is carried over; the original exception type and stack are
            ' not kept.
            Throw New Exception(String.Format("{0}", ex.Message))

        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns for the new record. A Nothing entity raises the
    ''' NothingObjectToSave message, which the catch then wraps like any other error.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_IntegratorConfig_Info) As Integer
        Try
            'Comprobar Que La Entidad no Sea Nula
            If EntityObject IsNot Nothing Then
                'llamo al metodo que inserta y retorno la llave del registro insertado
                Return Functions.InsertinBook(BookName, EOTODM(EntityObject), Nothing, Me.ConnectionString)
            Else
                Throw New Exception(NothingObjectToSave)
            End If

        Catch ex As Exception
            Dim mensaje As String = String.Format("Ha ocurrido el Siguiente Error al Insertar una Nueva Configuracion del Proceso de Integración en la base de datos. <br> {0}", ex.Message)
            ' The wrapped message is written to the console before being rethrown.
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column produced by EOTODM on the row identified by EntityObject.Id, so the
    ''' process ids and flags are overwritten along with the text fields.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_IntegratorConfig_Info) As Integer
        Try
            'Comprobar Que La Entidad no Sea Nula
            If EntityObject IsNot Nothing Then
                'llamo al metodo que actualiza el registro
                Return Functions.UpdateinBook(BookName, EOTODM(EntityObject), Nothing, EntityObject.Id, Me.ConnectionString)
            Else
                Throw New Exception(NothingObjectToSave)
            End If

        Catch ex As Exception
            Dim mensaje As String = String.Format("Ha ocurrido el Siguiente Error al actualizar la información de la Libranza en la base de datos. <br> {0}", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Soft delete by configuration key: the record is located through GetIntegratorConfig, which
    ''' also loads its pages and subsets, and then only its key column is updated. When no record
    ''' matches, the method falls through and returns 0.
    ''' </summary>
    Public Function Delete(ConfigurationKey As String) As Integer
        Try
            Dim EntityObject As CLS_IntegratorConfig_Info = GetIntegratorConfig(ConfigurationKey)
            If EntityObject IsNot Nothing Then
                Dim FieldList As New List(Of CLS_FieldValues)
                ' 0 - Id turns, for example, Id 17 into -17. The value is sent as text tagged as
                ' Numero, and the update still targets the row by its current Id 17.
                FieldList.Add(New CLS_FieldValues(Consts.FieldDataKey, CStr(0 - EntityObject.Id), FieldType.Numero))
                'llamo al metodo que actualiza el registro con la llave en negativo
                Return Functions.UpdateinBook(BookName, FieldList, Nothing, EntityObject.Id, Me.ConnectionString)
            End If
        Catch ex As Exception
            Dim mensaje As String = String.Format("Ha ocurrido el Siguiente Error al actualizar la información de la Libranza en la base de datos. <br> {0}", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
        ' Reached only when the lookup found no record.
        Return 0
    End Function

    ''' <summary>
    ''' Builds the field list for insert and full update. Id is not included, because Update passes
    ''' it separately as the row selector. The FieldType tag tells the book functions how to treat
    ''' each value: Clave, Texto, SiNo or Numero.
    ''' </summary>
    Private Function EOTODM(ByVal EntityObject As CLS_IntegratorConfig_Info) As List(Of CLS_FieldValues)
        Try
            Dim FieldsValues As New List(Of CLS_FieldValues)


            With EntityObject
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataClass, .Key, FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataName, .Name, FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataDescription, .Description, FieldType.Texto))
                ' CStr on a Boolean gives "True" or "False", and that text is what reaches the
                ' SiNo field.
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataEmailButton, CStr(.ShowEmailButton), FieldType.SiNo))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataNumSummary, CStr(.SummaryTypeNum), FieldType.SiNo))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataUseSchedule, CStr(.UseSchedule), FieldType.SiNo))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataBookName, .BookName, FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataViewKey, .ViewKey, FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataScheduleKey, .ScheduleKey, FieldType.Clave))
                ' Integer ids are sent as their decimal text, so a default of 0 is written as "0".
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataAddProcessId, CStr(.AddProcessId), FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataEditProcessId, CStr(.EditProcessId), FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataDeleteProcessId, CStr(.DeleteProcessId), FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataRefreshTime, CStr(.RefreshDataTime), FieldType.Numero))
                ' Always written, even though DMToEO tolerates tables that lack this column.
                FieldsValues.Add(New CLS_FieldValues(Consts.FieldDataAllowUserCustomization, CStr(.AllowUsercustomization), FieldType.SiNo))
            End With
            Return FieldsValues

        Catch ex As Exception
            ' Only the inner message is carried over, as in DMToEO.
            Throw New Exception(String.Format("{0}", ex.Message))

        End Try
    End Function

    ''' <summary>
    ''' Returns Id, key, name and description for every row of the header table, ordered by the key
    ''' column. The query has no filter, so rows whose key was negated by Delete also appear and
    ''' sort first.
    ''' </summary>
    Public Function GetSimpleReport() As DataTable
        Try
            Dim Catalog As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim HeaderTable As String = Catalog.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(HeaderTable) Then
                Dim query As New System.Text.StringBuilder
                ' The StringBuilder assembles the query one line at a time, and AppendLine puts a
                ' line break between the clauses.
                query.AppendLine(String.Format("select {0},", Consts.FieldDataKey))
                query.AppendLine(String.Format("       {0}, {1}, {2}", Consts.FieldDataClass, Consts.FieldDataName, Consts.FieldDataDescription))
                query.AppendLine(String.Format("from [{0}]", HeaderTable))
                query.AppendLine(String.Format("order by {0}", Consts.FieldDataKey))

                ' The table is returned as-is, with no mapping to entities.
                Return SqlHelper.ExecuteDatatable(query.ToString, Me.ConnectionString)
            Else
                ' This path throws inside the Try, so the catalog error reaches the caller wrapped
                ' in the report-specific message.
                Throw New Exception(String.Format(ErrorLoadingHeaderTable, BookName))
            End If

        Catch ex As Exception
            Dim mensaje As String = String.Format("Ha ocurrido el Siguiente Error al obtener las Libranzas en la base de datos. <br> {0}", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Updates only the three process-id columns of an existing record and leaves all other fields
    ''' untouched.
    ''' </summary>
    Public Function SaveBindingProcessButtons(ByVal EntityObject As CLS_IntegratorConfig_Info) As Integer
        Try
            'Comprobar Que La Entidad no Sea Nula
            If EntityObject IsNot Nothing Then

                ' An Id of 0 or below returns 0 without writing anything. This covers entities
                ' that were never inserted and rows whose key Delete has negated.
                If EntityObject.Id <= 0 Then Return 0

                Dim fieldValuesTo As New List(Of CLS_FieldValues)

                With EntityObject
                    ' Values are taken as they are on the entity, so a process id left at 0 is
                    ' written as 0.
                    fieldValuesTo.Add(New CLS_FieldValues(Consts.FieldDataAddProcessId, CStr(.AddProcessId), FieldType.Numero))
                    fieldValuesTo.Add(New CLS_FieldValues(Consts.FieldDataEditProcessId, CStr(.EditProcessId), FieldType.Numero))
                    fieldValuesTo.Add(New CLS_FieldValues(Consts.FieldDataDeleteProcessId, CStr(.DeleteProcessId), FieldType.Numero))
                End With

                'llamo al metodo que actualiza el registro
                Return Functions.UpdateinBook(BookName, fieldValuesTo, Nothing, EntityObject.Id, Me.ConnectionString)
            Else
                Throw New Exception(NothingObjectToSave)
            End If
        Catch ex As Exception
            ' A Nothing entity is also reported through this wrapped message.
            Throw New Exception(String.Format("Ha ocurrido el Siguiente Error al Guardar las Ligaduras entre los Objetos. <br> {0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
