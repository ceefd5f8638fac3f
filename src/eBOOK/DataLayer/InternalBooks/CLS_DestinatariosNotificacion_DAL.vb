' Reads, inserts, updates and deletes notification recipient rows for the book named by BookName.
' Each row holds a notification code, receiver code, receiver type and receiver name, and reads
' map it to a CLS_DestinatariosNotificacion_Info through GetEntityHeader. Most operations have
' overloads in two families. One family uses the instance ConnectionString or a
' CLS_SqlCommandWithTransaction and resolves the physical table through
' CLS_MAESTRA.GetHeaderTableName, or hands GetListFields output to
' Functions.InsertinBook/UpdateinBook. The other takes an explicit connection string or
' SqlTransaction, writes SQL against the fixed [Encabezado] table, and acts only when
' [GLOBAL].ConnectionExistsDbMinetra is True. Inserts, updates and soft deletes stamp the current
' user's initials from [GLOBAL].gUsuario, so that global must be set before calling them.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Clase que gestiona la información de la Base de datos de Minetra.
    ''' </summary>
    Public Class CLS_DestinatariosNotificacion_DAL

#Region "Constantes"
        ''' <summary>
        ''' NombreLibro
        ''' </summary>
        Public Const BookName As String = "DestinatariosNotificacion"

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' ConnectionString
        ''' </summary>
        Public Property ConnectionString As String = Nothing

#End Region

#Region "Propiedades Adicionales"

        ''' <summary>
        ''' Inicializa una nueva instancia de la clase <see cref="CLS_DestinatariosNotificacion_DAL"/> class.
        ''' </summary>
        Public Sub New()

            ' The property is filled only when the global config exists and holds a non-empty
            ' system connection string. Otherwise ConnectionString stays Nothing, and the
            ' overloads without a connection argument pass Nothing on to CLS_MAESTRA and
            ' SqlHelper.
            If (Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If

        End Sub

#End Region

#Region "Funciones Públicas"

        ''' <summary>
        ''' Retorna el Objeto de tipo CLS_DestinatariosNotificacion_Info.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_DestinatariosNotificacion_Info

            Try

                ' The header table is looked up from the book definition with this instance's
                ' connection string, so the query targets whatever table the definition names
                ' rather than a fixed table.
                Dim iBookName As New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }

                'Obtenemos el nombre del encabezado de la Bd del Libro.
                Dim _HeaderTableName As String = iBookName.GetHeaderTableName(BookName)

                'Validamos si existe o no información en el Libro.
                If String.IsNullOrWhiteSpace(_HeaderTableName) Then
                    ' This is thrown inside the Try, so the caller receives it wrapped again by
                    ' the Catch below.
                    Throw New Exception(String.Format("No se Pudo Obtener la Definición del Libro [{0}].", BookName))
                End If

                'Definimos la consulta.
                Dim sQuery As String = String.Format("SELECT [{0}].*,[Creacion].[NombreCompuesto] AS [NombreCreacion],[Modificacion].[NombreCompuesto] AS [NombreModificacion] FROM [{0}]  INNER JOIN [usuario_aplicacion] AS [Creacion] ON [Creacion].[Iniciales]=[{0}].[usuario_creador] INNER JOIN [usuario_aplicacion] AS [Modificacion] ON [Modificacion].[Iniciales]=[{0}].[usuario_modifico] Where ID={1}", _HeaderTableName, Id)

                ' The query joins usuario_aplicacion twice on initials, once for the creator and
                ' once for the modifier, adding NombreCreacion and NombreModificacion. Because
                ' both are INNER JOINs, a row whose creator or modifier initials match no user is
                ' not returned, and the method yields Nothing. GetEntityHeader ignores the two
                ' name columns.
                Dim TableDatos As DataTable
                TableDatos = SqlHelper.ExecuteDatatable(sQuery, ConnectionString)

                ' Only the first row is mapped. A null or empty table gives Nothing instead of an
                ' exception.
                If Not TableDatos Is Nothing AndAlso TableDatos.Rows.Count > 0 Then
                    Return GetEntityHeader(TableDatos.Rows(0))
                Else
                    Return Nothing
                End If

            Catch ex As Exception

                ' Every failure, including the missing-definition exception, is rethrown as a
                ' plain Exception that carries only the inner message after an HTML line break.
                ' The inner exception type and stack trace are not kept.
                Throw New Exception(String.Format("Error al Obtener el Objeto de tipo [CLS_DestinatariosNotificacion_Info]. <br /> [{0}]", ex.Message))

            End Try

        End Function

        ''' <summary>
        ''' This overload skips the book-definition lookup and reads the fixed
        ''' [Encabezado].[DestinatariosNotificacion] table with the supplied connection string,
        ''' which shadows the property. When the global connection flag is not True it returns
        ''' Nothing without querying.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer, ConnectionString As String) As CLS_DestinatariosNotificacion_Info

            Try
                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True) Then

                    ' There are no user joins here, so a row is found even when its creator or
                    ' modifier initials have no user record. Id is an Integer and is formatted
                    ' into the SQL as plain digits.
                    Dim sQuery As String = String.Format("SELECT * FROM [Encabezado].[DestinatariosNotificacion]  Where ID={0}", Id)

                    Dim TableDatos As DataTable
                    TableDatos = SqlHelper.ExecuteDatatable(sQuery, ConnectionString)

                    If Not TableDatos Is Nothing AndAlso TableDatos.Rows.Count > 0 Then
                        Return GetEntityHeader(TableDatos.Rows(0))
                    Else
                        Return Nothing
                    End If

                Else

                    Return Nothing

                End If
            Catch ex As Exception

                Throw New Exception(String.Format("Error al Obtener el Objeto de tipo [CLS_DestinatariosNotificacion_Info]. <br /> [{0}]", ex.Message))

            End Try

        End Function

        ''' <summary>
        ''' Retorna los destinatarios de una notificación.
        ''' </summary>
        Public Function GetDestinatarios(NotificationCode As String) As DataTable

            ' Returns the raw table of every header row whose NotificationCode equals the
            ' argument. Callers map the rows themselves, for example with GetEntityHeader.
            Try

                Dim iBookName As New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }

                'Obtenemos el nombre del encabezado de la Bd del Libro.
                Dim _HeaderTableName As String = iBookName.GetHeaderTableName(BookName)

                'Validamos si existe o no información en el Libro.
                If String.IsNullOrWhiteSpace(_HeaderTableName) Then
                    Throw New Exception(String.Format("No se Pudo Obtener la Definición del Libro [{0}].", BookName))
                End If

                'Definimos la consulta.
                Dim sQuery As String = String.Format("SELECT * FROM [{0}] Where NotificationCode='{1}'", _HeaderTableName, SqlText(NotificationCode))

                ' SqlText doubles single quotes, so a code such as AB'C is written as 'AB''C'
                ' inside the literal. A Nothing code formats as empty text, so the query then
                ' matches rows whose NotificationCode is empty.
                Dim TableDatos As DataTable
                TableDatos = SqlHelper.ExecuteDatatable(sQuery, ConnectionString)

                ' The table is returned exactly as SqlHelper gives it, with no null or row-count
                ' check, unlike GetEntityObject.
                Return TableDatos

            Catch ex As Exception

                Throw New Exception(String.Format("Error al Consultar las Variables de una notificación. <br /> [{0}]", ex.Message))

            End Try

        End Function


        ''' <summary>
        ''' Transactional variant: both the table-name lookup and the select go through the caller's
        ''' CLS_SqlCommandWithTransaction. CLS_MAESTRA is created without a connection string here
        ''' because the transaction object is passed to the lookup instead.
        ''' </summary>
        Public Function GetDestinatarios(NotificationCode As String, Transact As CLS_SqlCommandWithTransaction) As DataTable

            Try

                Dim iBookName As New CLS_MAESTRA

                'Obtenemos el nombre del encabezado de la Bd del Libro.
                Dim _HeaderTableName As String = iBookName.GetHeaderTableName(BookName, Transact)

                'Validamos si existe o no información en el Libro.
                If String.IsNullOrWhiteSpace(_HeaderTableName) Then
                    Throw New Exception(String.Format("No se Pudo Obtener la Definición del Libro [{0}].", BookName))
                End If

                'Definimos la consulta.
                Dim sQuery As String = String.Format("SELECT * FROM [{0}] Where NotificationCode='{1}'", _HeaderTableName, SqlText(NotificationCode))

                Dim _table As DataTable = Transact.ExecuteDatable(sQuery)
                Return _table

            Catch ex As Exception

                Throw New Exception(String.Format("Error al Consultar las Variables de una notificación. <br /> [{0}]", ex.Message))

            End Try

        End Function

        ''' <summary>
        ''' Retorna los destinatarios de una notificación.
        ''' </summary>
        Public Function GetDestinatarios(NotificationCode As String, ConnectionString As String) As DataTable

            ' This overload builds the table name from BookName under the [Encabezado] schema,
            ' which is the same table the other explicit-connection methods use. It returns
            ' Nothing when the global flag is not True or the code is null, empty or whitespace,
            ' whereas the book-based overloads query with an empty literal in that case.
            Try

                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not String.IsNullOrWhiteSpace(NotificationCode)) Then
                    Dim sQuery As String = String.Format("SELECT * FROM [Encabezado].[{0}] Where NotificationCode='{1}'", BookName, SqlText(NotificationCode))

                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(sQuery, ConnectionString)

                    Return dt
                Else

                    Return Nothing

                End If

            Catch ex As Exception

                Throw New Exception(String.Format("Error al Consultar las Variables de una notificación. <br /> [{0}]", ex.Message))

            End Try

        End Function

        ''' <summary>
        ''' Retorna el encabezado.
        ''' </summary>
        ''' <param name="Row">Fila con la información del destinatario.</param>
        Public Function GetEntityHeader(Row As DataRow) As CLS_DestinatariosNotificacion_Info
            ' Maps one result row to a new entity. A Nothing row gives Nothing, and a DBNull
            ' column leaves the matching property at its default.
            Try

                If (Row Is Nothing) Then Return Nothing

                Dim Entity As New CLS_DestinatariosNotificacion_Info

                With Entity

                    ' Id is the only column checked for existence. NotificationCode, ReceiverCode,
                    ' ReceiverType and ReceiverName must exist in the row's table, or indexing by
                    ' name throws and the Catch rewraps the error.
                    If Row.Table.Columns.Contains("Id") AndAlso Not IsDBNull(Row("Id")) Then
                        .Id = CInt(Row("Id"))
                    End If
                    If Not IsDBNull(Row("NotificationCode")) Then
                        .NotificationCode = CStr(Row("NotificationCode"))
                    End If
                    If Not IsDBNull(Row("ReceiverCode")) Then
                        .ReceiverCode = CStr(Row("ReceiverCode"))
                    End If
                    If Not IsDBNull(Row("ReceiverType")) Then
                        ' The stored text is matched exactly and case-sensitively: "R" becomes
                        ' eReceiverType.R, while "r", "X" or an empty string all become NA. The
                        ' letters are the enum member names that inserts write with ToString, so a
                        ' written value reads back unchanged.
                        Select Case CStr(Row("ReceiverType"))
                            Case "U" : .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.U
                            Case "R" : .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.R
                            Case "A" : .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.A
                            Case Else : .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.NA
                        End Select
                    End If
                    If Not IsDBNull(Row("ReceiverName")) Then
                        .ReceiverName = CStr(Row("ReceiverName"))
                    End If


                End With

                Return Entity

            Catch ex As Exception
                ' Conversion errors, such as a non-numeric Id for CInt, surface here with the
                ' inner message.
                Throw New Exception(String.Format("No Se Pudo Obtener el Encabezado. <br /> [{0}]", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Realiza la inserción del Objeto de tipo CLS_DestinatariosNotificacion_Info en el modelo Libro.
        ''' </summary>
        ''' <param name="EntityObject">Objeto de tipo CLS_DestinatariosNotificacion_Info.</param>
        Public Function Insert(EntityObject As CLS_DestinatariosNotificacion_Info) As Integer

            ' Inserts through the generic book routine with the creator field included (Creating =
            ' True) and the instance ConnectionString. The returned Integer is whatever
            ' Functions.InsertinBook returns, and a Nothing entity is rejected before any database
            ' call.
            Try

                If EntityObject IsNot Nothing Then

                    Return Functions.InsertinBook(BookName, GetListFields(EntityObject, True), Nothing, ConnectionString)

                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                ' The message goes to console output before it is rethrown, so each failed insert
                ' or update is also logged there.
                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Builds the INSERT directly for the fixed table with the supplied connection string. The
        ''' same "not received correctly" exception is thrown both for a Nothing entity and when the
        ''' global connection flag is not True.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_DestinatariosNotificacion_Info, ConnectionString As String) As Integer

            Try
                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                    Dim SQL As New StringBuilder("INSERT INTO [Encabezado].[DestinatariosNotificacion]")

                    SQL.AppendLine()
                    SQL.AppendLine("([usuario_creador],[fecha_creacion],[usuario_modifico],[fecha_modificacion],[NotificationCode],[ReceiverCode],[ReceiverType],[ReceiverName])")
                    ' Placeholder {0} feeds both usuario_creador and usuario_modifico, and both
                    ' dates take GETDATE(), so a new row starts with identical creation and
                    ' modification stamps. ReceiverType is written as its enum name, for example
                    ' U. Every other text value passes through SqlText.
                    SQL.AppendFormat("SELECT '{0}',GETDATE(),'{0}', GETDATE(),'{1}','{2}','{3}','{4}' ", SqlText([GLOBAL].gUsuario.Iniciales), SqlText(EntityObject.NotificationCode), SqlText(EntityObject.ReceiverCode), EntityObject.ReceiverType.ToString(), SqlText(EntityObject.ReceiverName))
                    SQL.AppendLine()

                    ' The INSERT and the SCOPE_IDENTITY select are sent as one batch, so the
                    ' scalar returned is the identity generated by this insert in the same scope,
                    ' cast to INT.
                    SQL.AppendLine("SELECT CAST(SCOPE_IDENTITY() AS INT) AS [ID]")
                    SQL.AppendLine("")
                    SQL.AppendLine("")

                    ' The first column of the first result row, the new ID, is converted to
                    ' Integer on assignment.
                    Dim Result As Integer = SqlHelper.ExecuteScalar(SQL.ToString, ConnectionString)

                    Return Result

                Else

                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")

                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Realiza la inserción del Objeto de tipo CLS_DestinatariosNotificacion_Info en el modelo Libro.
        ''' </summary>
        ''' <param name="EntityObject">Objeto de tipo CLS_DestinatariosNotificacion_Info.</param>
        Public Function Insert(EntityObject As CLS_DestinatariosNotificacion_Info, Transact As CLS_SqlCommandWithTransaction) As Integer

            ' Same field list as the first Insert, but the insert runs through the caller's
            ' CLS_SqlCommandWithTransaction instead of the instance connection string.
            Try

                If EntityObject IsNot Nothing Then
                    Return Functions.InsertinBook(BookName, GetListFields(EntityObject, True), Nothing, Transact)
                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Sends the same batch as the connection-string overload on the SqlTransaction's own
        ''' connection. The transaction must still be active, because ADO.NET clears
        ''' Transaction.Connection after commit or rollback.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_DestinatariosNotificacion_Info, Transact As SqlClient.SqlTransaction) As Integer

            Try
                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                    Dim SQL As New StringBuilder("INSERT INTO [Encabezado].[DestinatariosNotificacion]")

                    SQL.AppendLine()
                    SQL.AppendLine("([usuario_creador],[fecha_creacion],[usuario_modifico],[fecha_modificacion],[NotificationCode],[ReceiverCode],[ReceiverType],[ReceiverName])")
                    SQL.AppendFormat("SELECT '{0}',GETDATE(),'{0}', GETDATE(),'{1}','{2}','{3}','{4}' ", SqlText([GLOBAL].gUsuario.Iniciales), SqlText(EntityObject.NotificationCode), SqlText(EntityObject.ReceiverCode), EntityObject.ReceiverType.ToString(), SqlText(EntityObject.ReceiverName))
                    SQL.AppendLine()

                    SQL.AppendLine("SELECT CAST(SCOPE_IDENTITY() AS INT) AS [ID]")
                    SQL.AppendLine("")
                    SQL.AppendLine("")

                    Dim Result As Integer = SqlHelper.ExecuteScalar(SQL.ToString, Transact.Connection, Transact)

                    Return Result

                Else

                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")

                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Realiza la actualización del Objeto de tipo CLS_DestinatariosNotificacion_Info en el modelo Libro.
        ''' </summary>
        ''' <param name="EntityObject">Objeto de tipo CLS_DestinatariosNotificacion_Info.</param>
        Public Function Update(EntityObject As CLS_DestinatariosNotificacion_Info) As Integer

            ' GetListFields is called without Creating, so usuario_creador is not sent and only
            ' usuario_modifico is refreshed. The target row is chosen by the entity's Id, widened
            ' to Long for UpdateinBook.
            Try

                If EntityObject IsNot Nothing Then
                    Return Functions.UpdateinBook(BookName, GetListFields(EntityObject), Nothing, CLng(EntityObject.Id), ConnectionString)
                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Runs a direct UPDATE keyed by Id and returns ExecuteNonQuery's row count, so 0 means no
        ''' row had that Id. Creator columns are left untouched.
        ''' </summary>
        Public Function Update(EntityObject As CLS_DestinatariosNotificacion_Info, ConnectionString As String) As Integer

            Try

                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                    Dim SQL As New StringBuilder
                    ' String.Format renders the boxed ReceiverType enum by its member name, so the
                    ' column gets the same letter text the inserts write. The Integer Id is placed
                    ' unquoted in the WHERE clause.
                    SQL.AppendFormat("UPDATE [Encabezado].[DestinatariosNotificacion] SET " &
                                                                         "[NotificationCode]='{0}', [ReceiverCode]='{1}', [ReceiverType]='{2}',[ReceiverName]='{3}' , [usuario_modifico]='{4}', [fecha_modificacion]=GETDATE() WHERE Id={5}", SqlText(EntityObject.NotificationCode), SqlText(EntityObject.ReceiverCode), EntityObject.ReceiverType, SqlText(EntityObject.ReceiverName), SqlText([GLOBAL].gUsuario.Iniciales), EntityObject.Id)

                    Dim Result As Integer = SqlHelper.ExecuteNonQuery(SQL.ToString, ConnectionString)

                    Return Result
                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Realiza la actualización del Objeto de tipo CLS_DestinatariosNotificacion_Info en el modelo Libro.
        ''' </summary>
        ''' <param name="EntityObject">Objeto de tipo CLS_DestinatariosNotificacion_Info.</param>
        Public Function Update(EntityObject As CLS_DestinatariosNotificacion_Info, Transact As CLS_SqlCommandWithTransaction) As Integer

            Try

                If EntityObject IsNot Nothing Then
                    ' Transactional book-routine update: same fields as the instance-connection
                    ' overload, executed through the caller's CLS_SqlCommandWithTransaction.
                    Return Functions.UpdateinBook(BookName, GetListFields(EntityObject), Nothing, CLng(EntityObject.Id), Transact)
                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        Public Function Update(EntityObject As CLS_DestinatariosNotificacion_Info, Transact As SqlClient.SqlTransaction) As Integer

            Try

                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                    Dim SQL As New StringBuilder
                    SQL.AppendFormat("UPDATE [Encabezado].[DestinatariosNotificacion] SET " &
                                                                         "[NotificationCode]='{0}', [ReceiverCode]='{1}', [ReceiverType]='{2}',[ReceiverName]='{3}' , [usuario_modifico]='{4}', [fecha_modificacion]=GETDATE() WHERE Id={5}", SqlText(EntityObject.NotificationCode), SqlText(EntityObject.ReceiverCode), EntityObject.ReceiverType, SqlText(EntityObject.ReceiverName), SqlText([GLOBAL].gUsuario.Iniciales), EntityObject.Id)

                    ' Executes the same UPDATE on the SqlTransaction's connection so that it joins
                    ' that transaction.
                    Dim Result As Integer = SqlHelper.ExecuteNonQuery(SQL.ToString, Transact.Connection, Transact, 0)

                    Return Result
                Else
                    Throw New Exception("No se ha Recibido la información del Objeto Correctamente.")
                End If

            Catch ex As Exception

                Dim sError As String = String.Format("Error en la Inserción del Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message)

                Console.WriteLine(sError)

                Throw New Exception(sError)

            End Try

        End Function

        ''' <summary>
        ''' Retorna la Lista de Parametros en Forma de List(Of CLS_FieldValues) para Realizar la inserción en el Libro.
        ''' </summary>
        ''' <param name="s">Objeto Principal con la Información</param>
        Private Function GetListFields(s As CLS_DestinatariosNotificacion_Info, Optional Creating As Boolean = False) As List(Of CLS_FieldValues)

            ' With Creating = True the list has six entries (NotificationCode, ReceiverCode,
            ' ReceiverType, ReceiverName, usuario_creador, usuario_modifico). With False it has
            ' five, without usuario_creador.
            Try

                Dim _list As New List(Of CLS_FieldValues)

                With s

                    ' NotificationCode and ReceiverType are passed as Clave fields, and the others
                    ' as Texto. ReceiverType goes as its enum name, matching the text
                    ' GetEntityHeader maps back. Id is not in this list.
                    _list.Add(New CLS_FieldValues("NotificationCode", .NotificationCode, ModEnums.FieldType.Clave))
                    _list.Add(New CLS_FieldValues("ReceiverCode", .ReceiverCode, ModEnums.FieldType.Texto))
                    _list.Add(New CLS_FieldValues("ReceiverType", .ReceiverType.ToString, ModEnums.FieldType.Clave))
                    _list.Add(New CLS_FieldValues("ReceiverName", .ReceiverName, ModEnums.FieldType.Texto))
                    ' The creator is sent only when inserting, so an update keeps the original
                    ' creator.
                    If Creating Then _list.Add(New CLS_FieldValues("usuario_creador", [GLOBAL].gUsuario.Iniciales, ModEnums.FieldType.Texto))
                    ' The modifier is always the current user. If [GLOBAL].gUsuario is Nothing,
                    ' accessing Iniciales throws, and the Catch rewraps the error.
                    _list.Add(New CLS_FieldValues("usuario_modifico", [GLOBAL].gUsuario.Iniciales, ModEnums.FieldType.Texto))

                End With

                Return _list

            Catch ex As Exception
                Throw New Exception(String.Format("Lista de Parametros para la Inserción del Objeto. <br /> [{0}]", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Realiza la Eliminación del Objeto de Tipo CLS_DestinatariosNotificacion_Info.
        ''' </summary>
        ''' <param name="Id">Identificador</param>
        Public Function Delete(Id As Integer) As Boolean

            ' Hard delete: the table name is looked up with a CLS_MAESTRA that has no connection
            ' string set, and there is no empty-name check here. The DELETE then runs on the
            ' instance ConnectionString.
            Try
                Dim iBookName As New CLS_MAESTRA
                Dim _HeaderTableName As String = iBookName.GetHeaderTableName(BookName)
                SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}] WHERE [ID]={1}", _HeaderTableName, Id), ConnectionString)
                ' True means only that no exception occurred; it is also returned when no row had
                ' that ID.
                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("No se Pudo Eliminar el Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Soft delete: sets Borrado = 1 and refreshes the modifier stamps instead of removing the
        ''' row. The read methods do not filter on Borrado, so soft-deleted rows are still returned.
        ''' </summary>
        Public Function Delete(Id As Integer, ConnectionString As String) As Boolean

            Try
                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Id > 0) Then
                    ' The DELETE runs only when the global flag is True and Id is positive. For Id
                    ' = 0 or a negative Id, nothing is executed and the method returns False.
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE [Encabezado].[{0}] SET [Borrado]=1,[usuario_modifico]='{1}',[fecha_modificacion]=GETDATE() WHERE [ID]={2}", BookName, SqlText([GLOBAL].gUsuario.Iniciales), Id), ConnectionString)
                    Return True
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("No se Pudo Eliminar el Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message))
            End Try

            ' Reached only when the guard fails, because the Catch always rethrows.
            Return False

        End Function

        ''' <summary>
        ''' Same soft delete, executed on the SqlTransaction's connection inside that transaction.
        ''' </summary>
        Public Function Delete(Id As Integer, Transact As SqlClient.SqlTransaction) As Boolean

            Try
                'Verificamos la Existencia de la Conection String de minetra.
                If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Id > 0) Then
                    SqlHelper.ExecuteNonQuery(String.Format("UPDATE [Encabezado].[{0}] SET [Borrado]=1,[usuario_modifico]='{1}',[fecha_modificacion]=GETDATE() WHERE [ID]={2}", BookName, SqlText([GLOBAL].gUsuario.Iniciales), Id), Transact.Connection, Transact, 0)
                    Return True
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("No se Pudo Eliminar el Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message))
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Hard delete inside the caller's CLS_SqlCommandWithTransaction. Both the table-name
        ''' lookup and the DELETE use that transaction object, and there is no Id range check.
        ''' </summary>
        Public Function Delete(Id As Integer, Transact As CLS_SqlCommandWithTransaction) As Boolean

            Try
                Dim iBookName As New CLS_MAESTRA
                Dim _HeaderTableName As String = iBookName.GetHeaderTableName(BookName, Transact)
                Dim sQuery As String = String.Format("DELETE FROM [{0}] WHERE [ID]={1}", _HeaderTableName, Id)
                Transact.ExecuteNonQuery(sQuery)

                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("No se Pudo Eliminar el Objeto de Tipo [DestinatariosNotificacion]. <br /> [{0}]", ex.Message))
            End Try

        End Function

#End Region

#Region "Funciones Privadas"

        ''' <summary>
        ''' Duplica las comillas simples de un texto que se incluye en una consulta SQL.
        ''' </summary>
        ''' <param name="Value">Texto a incluir en la consulta.</param>
        Private Shared Function SqlText(Value As String) As String
            ' Nothing passes through as Nothing, which String.Format then renders as empty text.
            ' Otherwise each single quote is doubled, so it's becomes it''s.
            If Value Is Nothing Then Return Nothing
            Return Value.Replace("'", "''")
        End Function

#End Region

    End Class

End Namespace
