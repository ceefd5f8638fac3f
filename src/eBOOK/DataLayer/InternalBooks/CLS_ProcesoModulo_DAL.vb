Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess


Namespace eBOOK.DataLayer.InternalBooks
''' <summary>Class    : CLS_ProcesoModulo_Info References Table: TAE_PROMODU</summary>
Public Class CLS_ProcesoModulo_DAL

    ''' <summary>
    ''' The same key is used to look up the header table, as the table name in direct queries, and
    ''' as the book for InsertinBook and UpdateinBook.
    ''' </summary>
    Public Const BookName As String = "ProcesosModulos"

    '------------------------------------------------------------------------------------------------
    ''' <summary>Propiedad que almacena la cadena de conexión.</summary>
    Public Property ConnectionString As String

    '------------------------------------------------------------------------------------------------
    ''' <summary> Constructor de la clase </summary>
    Public Sub New()
        ' If the configuration is missing or empty, ConnectionString stays Nothing, and the
        ' overloads that use Me.ConnectionString pass Nothing on to SqlHelper.
        If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    '------------------------------------------------------------------------------------------------
    ''' <summary>Obtiene una entidad de tipo CLS_ProcesoModulo de la base de datos a partir de su clave primaria.</summary>
    ''' <param name="Id">Clave primaria de la entidad a buscar</param>
    ''' <returns>Entidad de tipo CLS_ProcesoModulo con los datos obtenidos de la base de datos</returns> 
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ProcesoModulo_Info
        Try
            ' The table name is looked up from the catalogue on every call, using a new
            ' CLS_MAESTRA that shares this instance's connection string.
            Dim TableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)

            ' A blank name is rejected before the query is built, because otherwise the SQL would
            ' have no table after From.
            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception(String.Format("La tabla asociada al libro eBOOK <{0}> no es valida.", BookName))
            End If

            ' Id is an Integer, so it is formatted as digits only and needs no quoting.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Idprmo = {1}", TableName, Id), Me.ConnectionString)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Only the first row is mapped; any further matching rows are ignored.
                Return GetEntityObject(dt.Rows(0))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the message, so the original
            ' exception type and stack trace are not passed on.
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Obtiene una entidad de tipo CLS_ProcesoModulo de la base de datos a partir de su clave primaria. <b>Si ConnectionExistsDbMinetra=false retorna nulo.</b></summary>
    ''' <param name="Id">Clave primaria de la entidad a buscar</param>
    ''' <param name="ConnectionString">Cadena de conexión</param> 
    ''' <returns>Entidad de tipo CLS_ProcesoModulo con los datos obtenidos de la base de datos</returns> 
    Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_ProcesoModulo_Info
        Try
            ' If the flag is not True, the method returns Nothing without querying, which looks
            ' the same to callers as a missing row.
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] Then
                ' This overload uses BookName directly as the table name. The single-argument
                ' overload instead resolves the header table through CLS_MAESTRA.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From " & BookName & " Where Idprmo = {0}", Id), ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObject(dt.Rows(0))
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Obtiene un listado de las procesos dentro del sistema organizadas jerárquicamente. </summary>
    ''' <param name="ConnectionString">Cadena de conexión</param> 
    ''' <returns>DataTable con las areas obtenidas de la cadena de conexión ingresada</returns> 
    Public Function GetProcesosModulo(ByVal ConnectionString As String) As DataTable
        Try
            ' Rows are sorted by module and then by process name, so the processes of one module
            ' come together. The whole table is returned with no filter.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM TAE_PROMODU order by TAE_PROMODU.MODUINPR, TAE_PROMODU.NOMBPRMO"), ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary>Método que retorna el ID de un registro tomando como base el campo Code del mismo</summary>
    ''' <param name="Code">Elemento Code a buscar</param>
    ''' <returns>Id del elemento buscado solo es válido cuando el valor retornado es mayor a cero</returns>
    Public Function GetId(ByVal Code As String) As Integer
        Try
            ' A blank or whitespace code returns 0 without querying; callers treat 0 as not found.
            If Not String.IsNullOrWhiteSpace(Code) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT Idprmo FROM {0} WHERE Code = '{1}'", BookName, SqlText(Code)), Me.ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' If Idprmo is DBNull, ToString gives an empty string, so Parse throws and the
                    ' error is rethrown as a plain Exception.
                    Return Integer.Parse(dt.Rows(0).Item("Idprmo").ToString)
                Else
                    Return 0
                End If
            Else
                Return 0 'No se puede ejecutar la consulta porque el parámetro esta vacío
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary>Método que retorna el ID de un registro tomando como base el campo Code del mismo</summary>
    ''' <param name="Code">Elemento Code a buscar</param>
    ''' <param name="ConnectionString">Cadena de Conexion sobre la cual se ejecuta la instruccion</param>
    ''' <returns>Id del elemento buscado solo es válido cuando el valor retornado es mayor a cero</returns>
    Public Function GetId(ByVal Code As String, ByVal ConnectionString As String) As Integer
        Try
            ' A flag other than True and a blank code both give 0, the same result as a code that
            ' is not found.
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso Not String.IsNullOrWhiteSpace(Code) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT Idprmo FROM {0} WHERE Code = '{1}'", BookName, SqlText(Code)), ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return Integer.Parse(dt.Rows(0).Item("Idprmo").ToString)
                Else
                    Return 0
                End If
            Else
                Return 0 'No se puede ejecutar la consulta porque el parámetro esta vacío
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
    '------------------------------------------------------------------------------------------------
    ''' <summary>Método que retorna el ID de un registro tomando como base el campo Code del mismo</summary>
    ''' <param name="Code">Elemento Code a buscar</param>
    ''' <param name="Transact">Transaccion activa</param>
    ''' <returns>Id del elemento buscado solo es válido cuando el valor retornado es mayor a cero</returns>
    Public Function GetId(ByVal Code As String, ByVal Transact As Data.SqlClient.SqlTransaction) As Integer
        Try
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso Not String.IsNullOrWhiteSpace(Code) Then
                ' The lookup runs on the transaction's own connection, so it sees rows that the
                ' same transaction wrote but has not yet committed. Transact must not be Nothing
                ' once the flag is True and the code is not blank.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT Idprmo FROM {0} WHERE Code = '{1}'", BookName, SqlText(Code)), Transact.Connection, Transact)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return Integer.Parse(dt.Rows(0).Item("Idprmo").ToString)
                Else
                    Return 0
                End If
            Else
                Return 0 'No se puede ejecutar la consulta porque el parámetro esta vacío
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Retorna una entidad de tipo DataTable con la información recolectada </summary>
    ''' <returns> Entidad de tipo DataTable </returns>
    Private Function GetEntityObject(ByVal dr As DataRow) As CLS_ProcesoModulo_Info
        Try
            ' A missing row gives Nothing rather than an empty entity.
            If dr Is Nothing Then Return Nothing

            Dim Entity As New CLS_ProcesoModulo_Info
            With Entity
                ' Idprmo is read by its column name, but the other columns are read by property
                ' name. The row must have columns named Code, Name, Description and ModuleName, or
                ' the indexer throws and the mapping error is raised. A DBNull column leaves the
                ' property at its default.
                If Not IsDBNull(dr("Idprmo")) Then .Id = dr("Idprmo")
                If Not IsDBNull(dr(NameOf(Entity.Code))) Then .Code = dr(NameOf(Entity.Code))
                If Not IsDBNull(dr(NameOf(Entity.Name))) Then .Name = dr(NameOf(Entity.Name))
                If Not IsDBNull(dr(NameOf(Entity.Description))) Then .Description = dr(NameOf(Entity.Description))
                If Not IsDBNull(dr(NameOf(Entity.ModuleName))) Then .ModuleName = dr(NameOf(Entity.ModuleName))
            End With
            Return Entity
        Catch ex As Exception
            Throw New Exception(String.Format("No se puede ejecutar el mapeo del objeto por ocurrio la siguiente excepcion: {0}", ex.Message))
        End Try
    End Function

#Region "Métodos de inserción de datos"

    '------------------------------------------------------------------------------------------------
    ''' <summary> Inserta en la base de datos el objeto CLS_ProcesoModulo_Info ingresado como parámetro </summary>
    ''' <returns> Clave primaria del elemento insertado </returns>
    Public Function Insert(ByVal EntityObject As CLS_ProcesoModulo_Info) As Integer
        Try
            If EntityObject IsNot Nothing Then
                'Si la inserción múltiple fue satisfactoria retornará el Código primario del elemento insertado
                Return InsertinBook(BookName, GetFieldsValues(EntityObject), Nothing, Me.ConnectionString)
            Else
                ' This exception is caught by the Catch below, so the caller sees it with the
                ' "Error insertando" prefix, and it is also written to the console.
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error insertando: {0}", ex.Message)
            ' The message is written to standard output before it is rethrown.
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Inserta en la base de datos el objeto CLS_ProcesoModulo_Info ingresado como parámetro usando la cadena de conexión suministrada como parámetro. </summary>
    ''' <returns> Número de filas afectadas por la instrucción </returns>
    Public Function Insert(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal ConnectionString As String) As Integer
        Try
            ' If ConnectionExistsDbMinetra is anything other than True, the "no valid entity"
            ' exception is raised even when the entity is valid, so that message does not always
            ' mean a null entity.
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso EntityObject IsNot Nothing Then
                Dim sqlInsert As New Text.StringBuilder("INSERT INTO TAE_PROMODU (USUAINCO,INPRMODU,FECHINPR,CODIPRMO,NOMBPRMO,DESCPRMO,MODUINPR )")
                sqlInsert.AppendLine()
                sqlInsert.AppendLine("Values (")
                ' The values must follow the seven columns listed above in order: the user's
                ' initials, then the database clock for both INPRMODU and FECHINPR, then code,
                ' name, description and module. gUsuario must be set, or the access fails and the
                ' error is rethrown as "Error insertando".
                sqlInsert.AppendFormat("'{0}',GETDATE(),GETDATE(), '{1}','{2}','{3}','{4}'", SqlText(PROCNASA.GLOBAL.gUsuario.Iniciales), SqlText(EntityObject.Code), SqlText(EntityObject.Name), SqlText(EntityObject.Description), SqlText(EntityObject.ModuleName))
                sqlInsert.AppendLine()
                sqlInsert.AppendLine(")")
                sqlInsert.AppendLine("")
                sqlInsert.AppendLine("")
                ' This returns the number of rows affected, not the new key as the single-argument
                ' Insert does.
                Return SqlHelper.ExecuteNonQuery(sqlInsert.ToString, ConnectionString)
            Else
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error insertando: {0}", ex.Message)
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Inserta en la base de datos el objeto CLS_ProcesoModulo_Info ingresado como parámetro usando la conexion de la transaccion suministrada como parámetro. </summary>
    ''' <returns> Número de filas afectadas por la instrucción </returns>
    Public Function Insert(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal Transact As Data.SqlClient.SqlTransaction) As Integer
        Try
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso EntityObject IsNot Nothing Then
                Dim sqlInsert As New Text.StringBuilder("INSERT INTO TAE_PROMODU (USUAINCO,INPRMODU,FECHINPR,CODIPRMO,NOMBPRMO,DESCPRMO,MODUINPR )")
                sqlInsert.AppendLine()
                sqlInsert.AppendLine("Values (")
                sqlInsert.AppendFormat("'{0}',GETDATE(),GETDATE(), '{1}','{2}','{3}','{4}'", SqlText(PROCNASA.GLOBAL.gUsuario.Iniciales), SqlText(EntityObject.Code), SqlText(EntityObject.Name), SqlText(EntityObject.Description), SqlText(EntityObject.ModuleName))
                sqlInsert.AppendLine()
                sqlInsert.AppendLine(")")
                sqlInsert.AppendLine("")
                sqlInsert.AppendLine("")
                Return SqlHelper.ExecuteNonQuery(sqlInsert.ToString, Transact.Connection, Transact, Nothing)
            Else
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error insertando: {0}", ex.Message)
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function
#End Region

#Region "Métodos de actualización de datos"
    '------------------------------------------------------------------------------------------------
    ''' <summary> Actualiza la información del objeto de tipo CLS_ProcesoModulo_Info ingresado como parámetro en la base de datos </summary>
    ''' <returns> Número de filas afectadas por la instrucción </returns>
    Public Function Update(ByVal EntityObject As CLS_ProcesoModulo_Info) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Id only selects the row to update; it is not part of the field-value pairs.
                Return UpdateinBook(BookName, GetFieldsValues(EntityObject), Nothing, EntityObject.Id, Me.ConnectionString)
            Else
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error actualizando: {0}", ex.Message)
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------															
    ''' <summary> Actualiza la información del objeto de tipo CLS_ProcesoModulo_Info ingresado como parámetro en la base de datos </summary>
    ''' <returns> Número de filas afectadas por la instrucción </returns>
    Public Function Update(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal ConnectionString As String) As Integer
        Try
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso EntityObject IsNot Nothing Then
                Dim sqlUpdate As New Text.StringBuilder()
                ' Only the modification user and date are stamped here; the creation columns set
                ' by Insert are not touched. If no row has this Id, nothing is updated and the
                ' result is 0.
                sqlUpdate.AppendFormat("Update TAE_PROMODU Set CODIPRMO = '{0}',NOMBPRMO = '{1}',DESCPRMO = '{2}',MODUINPR = '{3}', USUAMOCO = '{4}', FECHMOPR = GETDATE() Where Idprmo = {5}", SqlText(EntityObject.Code), SqlText(EntityObject.Name), SqlText(EntityObject.Description), SqlText(EntityObject.ModuleName), SqlText(PROCNASA.GLOBAL.gUsuario.Iniciales), EntityObject.Id)
                Return SqlHelper.ExecuteNonQuery(sqlUpdate.ToString, ConnectionString)
            Else
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error actualizando: {0}", ex.Message)
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------															
    ''' <summary> Actualiza la información del objeto de tipo CLS_ProcesoModulo_Info ingresado como parámetro en la base de datos </summary>
    ''' <returns> Número de filas afectadas por la instrucción </returns>
    Public Function Update(ByVal EntityObject As CLS_ProcesoModulo_Info, ByVal Transact As Data.SqlClient.SqlTransaction) As Integer
        Try
            If PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.[True] AndAlso EntityObject IsNot Nothing Then
                Dim sqlUpdate As New Text.StringBuilder()
                sqlUpdate.AppendFormat("Update TAE_PROMODU Set CODIPRMO = '{0}',NOMBPRMO = '{1}',DESCPRMO = '{2}',MODUINPR = '{3}', USUAMOCO = '{4}', FECHMOPR = GETDATE() Where Idprmo = {5}", SqlText(EntityObject.Code), SqlText(EntityObject.Name), SqlText(EntityObject.Description), SqlText(EntityObject.ModuleName), SqlText(PROCNASA.GLOBAL.gUsuario.Iniciales), EntityObject.Id)
                Return SqlHelper.ExecuteNonQuery(sqlUpdate.ToString, Transact.Connection, Transact, Nothing)
            Else
                Throw New Exception("No se ingreso una entidad valida para ejecutar la instrucción de insercion en la base de datos")
            End If
        Catch ex As Exception
            Dim fullMessage As String = String.Format("Error actualizando: {0}", ex.Message)
            Console.WriteLine(fullMessage)
            Throw New Exception(fullMessage)
        End Try
    End Function
#End Region

    '------------------------------------------------------------------------------------------------															
    ''' <summary> Retorna una lista de pares de campos - valores que puede ser ingresada en la base de datos usando su método Insert/Update </summary>
    ''' <param name="EntityObject">Entidad valida a retornar los datos en forma de campos y valores para su inserción en la base de datos</param>
    ''' <returns> Lista de pares de campos - Valores para su inserción via instrucción SQL en la base de datos </returns>
    Private Function GetFieldsValues(ByVal EntityObject As CLS_ProcesoModulo_Info) As List(Of CLS_FieldValues)
        Try
            Dim FieldsValues As New List(Of CLS_FieldValues)

            With EntityObject
                'Se omite el campo de Código automático Idprmo
                FieldsValues.Add(New CLS_FieldValues(NameOf(EntityObject.Code), .Code, FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues(NameOf(EntityObject.Name), .Name, FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(NameOf(EntityObject.Description), .Description, FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(NameOf(EntityObject.ModuleName), .ModuleName, FieldType.Texto))
            End With
            Return FieldsValues
        Catch ex As Exception
            Throw New Exception(String.Format("No se pudo preparar el conjunto de pares Campo/Valor para la operación, por la siguiente excepción: {0}", ex.Message))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    ''' <summary> Duplica las comillas simples de un texto para usarlo dentro de un literal SQL </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        ' Nothing is returned as Nothing instead of calling Replace; String.Format then writes it
        ' as an empty string between the quotes.
        If Value Is Nothing Then Return Nothing
        ' Single quotes are doubled so the value stays inside the quotes around it in the SQL
        ' literal; for example O'Neil becomes O''Neil. Other characters pass through unchanged.
        Return Value.Replace("'", "''")
    End Function
End Class
End Namespace
