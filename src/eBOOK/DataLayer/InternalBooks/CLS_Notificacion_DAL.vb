' Reads and writes notification records through two parallel routes that share the row mapper
' GetEntityHeader and the quote-doubling helper EscapeSql. Overloads with no connection or
' transaction argument find the physical table for the book name through CLS_MAESTRA for reads.
' For inserts and updates they pass a field list built by CreateFieldValue to the Functions book
' layer. Overloads that take a connection string or a SqlTransaction instead build SQL text
' directly against the fixed table notificacion, and all of them except Delete first require
' [GLOBAL].ConnectionExistsDbMinetra to be True. Each query and command method catches any
' exception and rethrows a new one whose text wraps the original message.
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBOOK.DataLayer.InternalBooks

Public Class CLS_Notificacion_DAL
    ''' <summary>
    ''' Key passed to CLS_MAESTRA.GetHeaderTableName and to Functions.InsertinBook and UpdateinBook;
    ''' the direct-SQL overloads ignore it and name the table notificacion themselves.
    ''' </summary>
    Public Const BookName As String = "Notificaciones"

    ''' <summary>
    ''' Takes the system connection string only when CONFIG exists and the string is non-empty;
    ''' otherwise ConnectionString stays Nothing until a caller assigns it, and the book-route
    ''' methods then run with that value.
    ''' </summary>
    Public Sub New()
        If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Used by the overloads that take no connection argument. In overloads with a ConnectionString
    ''' parameter, the parameter shadows this property, so those methods never read it.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Consulta un registro de Notificacion
    ''' </summary>
    ''' <param name="Id">Identificación del registro Notificacion</param>
    ''' <returns>Objeto con los datos del Notificacion</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.InternalBooks.CLS_Notificacion_Info
        ' Resolves the table for BookName first, then fetches by numeric key. A missing book and a
        ' query failure both end in the same wrapped exception.
        Try
            Dim _User As New CLS_MAESTRA()
            _User.ConnectionString = Me.ConnectionString
            ' The lookup runs on a fresh CLS_MAESTRA that gets this instance's connection string,
            ' so it reads the same database as the query below.
            Dim TableName = _User.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(TableName) Then
                ' Thrown inside the Try, so the caller receives "error al consultar la entity
                ' Notificacion 'No existe el libro Notificaciones'" rather than this message
                ' alone.
                Throw New Exception(String.Format("No existe el libro {0}", BookName))
            End If
            ' Id is an Integer, so it is formatted as plain digits, e.g. 42 gives "Where
            ' Id_Notificacion = 42", with no quoting needed.
            Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Id_Notificacion = {1}", TableName, Id), Me.ConnectionString)
            If dtt IsNot Nothing AndAlso dtt.Rows.Count > 0 Then
                ' Only the first row is mapped; no rows, or a Nothing table, gives Nothing rather
                ' than an exception.
                Return GetEntityHeader(dtt.Rows(0))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' The new exception is built from the message only, so the original exception is not
            ' attached as InnerException and its stack trace is lost to the caller.
            Throw New Exception(String.Format("error al consultar la entity Notificacion '{0}'", ex.Message))
        End Try
    End Function

    Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As EntityObjects.InternalBooks.CLS_Notificacion_Info
        Try

            ' When the flag is anything other than True, no query runs and the method returns
            ' Nothing, the same result as a missing row.
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True) Then
                Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From notificacion  Where Id_Notificacion = {0}", Id), ConnectionString)
                If dtt IsNot Nothing AndAlso dtt.Rows.Count > 0 Then
                    Return GetEntityHeader(dtt.Rows(0))
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar la entity Notificacion '{0}'", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Despite its name, the parameter Id is matched against the text column Notificacion_Codigo,
    ''' and the method returns the numeric Id_Notificacion, or 0 when no row matches.
    ''' </summary>
    Public Function GetId(ByVal Id As String) As Integer
        Try
            Dim _User As New CLS_MAESTRA()
            _User.ConnectionString = Me.ConnectionString
            Dim TableName = _User.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception(String.Format("No existe el libro {0}", BookName))
            End If
            ' EscapeSql doubles embedded quotes before the code is placed between quotes, e.g.
            ' code it's becomes 'it''s' in the WHERE clause.
            Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Notificacion_Codigo = '{1}'", TableName, EscapeSql(Id)), Me.ConnectionString)
            If dtt IsNot Nothing AndAlso dtt.Rows.Count > 0 Then
                ' The key is read through its text form; a DBNull key gives an empty string, which
                ' CInt cannot convert, so that case surfaces as the wrapped exception.
                Return CInt(dtt.Rows(0)("Id_Notificacion").ToString())
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar la Notificacion '{0}'", ex.Message))
        End Try
    End Function

    Public Function GetId(ByVal NotificationCode As String, ByVal ConnectionString As String) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not String.IsNullOrWhiteSpace(NotificationCode)) Then

                ' This overload reads the Minetra table notificacion, without the CLS_MAESTRA
                ' lookup used by GetId(Id). A blank code or a connection flag that is not True
                ' returns 0 without querying.
                Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Notificacion_Codigo = '{1}'", "notificacion", EscapeSql(NotificationCode)), ConnectionString)
                ' As in the other lookups, only the first matching row counts if several rows
                ' share a code.
                If dtt IsNot Nothing AndAlso dtt.Rows.Count > 0 Then
                    Return Integer.Parse(dtt.Rows(0)("Id_Notificacion").ToString())
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar la Notificacion '{0}'", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Runs on the transaction's own connection and inside it, so it can see rows written earlier
    ''' in the same uncommitted transaction. Transact is only dereferenced when the flag and code
    ''' checks pass.
    ''' </summary>
    Public Function GetId(ByVal NotificationCode As String, ByVal Transact As System.Data.SqlClient.SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not String.IsNullOrWhiteSpace(NotificationCode)) Then

                Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where Notificacion_Codigo = '{1}'", "notificacion", EscapeSql(NotificationCode)), Transact.Connection, Transact)
                If dtt IsNot Nothing AndAlso dtt.Rows.Count > 0 Then
                    Return Integer.Parse(dtt.Rows(0)("Id_Notificacion").ToString())
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar la Notificacion '{0}'", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Consulta todos los registros de Notificacion
    ''' </summary>
    ''' <returns>Tabla con los datos de todos los Notificacions</returns>
    Public Function GetAllNotificacion() As DataTable
        Try
            Dim _User As New CLS_MAESTRA()
            _User.ConnectionString = Me.ConnectionString
            Dim TableName = _User.GetHeaderTableName(BookName)
            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception(String.Format("No existe el libro {0}", BookName))
            End If
            ' No filter is applied, so rows soft-deleted by DeleteDbMinetra (Estado_Registro = 0)
            ' are returned too.
            Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0}", TableName), Me.ConnectionString)
            ' The table is returned as SqlHelper produced it, with no mapping into entity objects.
            Return dtt
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar las Notificacions '{0}'", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Consulta todos los registros de Notificacion
    ''' </summary>
    ''' <returns>Tabla con los datos de todos los Notificacions</returns>
    Public Function GetAllNotificacion(ByVal ConnectionString As String) As DataTable
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True) Then
                ' Reads the Minetra table notificacion. Returns Nothing, not an empty table, when the
                ' connection flag is not True.
                Dim dtt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0}", "notificacion"), ConnectionString)
                Return dtt
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("error al consultar las Notificacions '{0}'", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Obtiene un objeto de tipo Notificacion apartir de un registro
    ''' </summary>
    ''' <param name="Row">Fila de una tabla de Notificacion</param>
    ''' <returns>Objeto con los datos cargados</returns>
    Public Function GetEntityHeader(ByVal Row As DataRow) As EntityObjects.InternalBooks.CLS_Notificacion_Info
        Try
            ' A Nothing row yields Nothing rather than an empty entity.
            If (Row Is Nothing) Then Return Nothing
            Dim Entity As New EntityObjects.InternalBooks.CLS_Notificacion_Info
            With Entity
                ' The columns from Id_Notificacion through Variable_Id are read without a
                ' Columns.Contains check, so a source table lacking any of them throws and is
                ' rewrapped as "error al cargar la Notificacion". A DBNull value leaves that
                ' property at its default.
                If Not IsDBNull(Row("Id_Notificacion")) Then .Id = CInt(Row("Id_Notificacion"))
                If Not IsDBNull(Row("Notificacion_Codigo")) Then .NotificationCode = CStr(Row("Notificacion_Codigo"))
                If Not IsDBNull(Row("Proceso_Codigo")) Then .ProcessCode = CStr(Row("Proceso_Codigo"))
                If Not IsDBNull(Row("Nombre")) Then .Name = CStr(Row("Nombre"))
                If Not IsDBNull(Row("Descripcion")) Then .Description = CStr(Row("Descripcion"))
                If Not IsDBNull(Row("Id_Medio_Envio")) Then
                    ' The stored text is compared with the enum member names, so "SMS" maps to
                    ' SMS, while any unrecognised text, e.g. "Fax", maps to None. A DBNull column
                    ' skips this block and leaves SendingMethod at its default.
                    Select Case CStr(Row("Id_Medio_Envio"))
                        Case EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.Emeail.ToString()
                            .SendingMethod = EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.Emeail
                        Case EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.SMS.ToString()
                            .SendingMethod = EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.SMS
                        Case EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.WhatsApp.ToString()
                            .SendingMethod = EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.WhatsApp
                        Case Else
                            .SendingMethod = EntityObjects.InternalBooks.CLS_Notificacion_Info.eSendingMethod.None
                    End Select
                End If

                If Not IsDBNull(Row("Plantilla_Envio")) Then .EmailTemplateName = CStr(Row("Plantilla_Envio"))
                If Not IsDBNull(Row("Variable_Id")) Then .VariableId = CInt(Row("Variable_Id"))

                ' Columns from here on are optional: each is checked with Columns.Contains before
                ' reading, so rows from tables without them still map, leaving those properties at
                ' their defaults.
                If Row.Table.Columns.Contains("Adjunta_Resultado") AndAlso Not IsDBNull(Row("Adjunta_Resultado")) Then .AttachResult = CBool(Row("Adjunta_Resultado"))
                If Row.Table.Columns.Contains("Campos_Tabla") AndAlso Not IsDBNull(Row("Campos_Tabla")) Then .TableFields = CStr(Row("Campos_Tabla"))
                If Row.Table.Columns.Contains("Campos_tabla_detalle") AndAlso Not IsDBNull(Row("Campos_tabla_detalle")) Then .TableFieldsdetails = CStr(Row("Campos_tabla_detalle"))
                If Row.Table.Columns.Contains("Remitente") AndAlso Not IsDBNull(Row("Remitente")) Then .Sender = CStr(Row("Remitente"))

                If Row.Table.Columns.Contains("Regla_Envio") AndAlso Not IsDBNull(Row("Regla_Envio")) Then .SendingRule = CStr(Row("Regla_Envio"))
                If Row.Table.Columns.Contains("Campos_agrupacion_tabla_detalle") AndAlso Not IsDBNull(Row("Campos_agrupacion_tabla_detalle")) Then .GroupFieldDetails = CStr(Row("Campos_agrupacion_tabla_detalle"))

                If Row.Table.Columns.Contains("Numero_registros_detalle") AndAlso Not IsDBNull(Row("Numero_registros_detalle")) Then .NumberFieldsToDisplay = CInt(Row("Numero_registros_detalle"))

            End With
            Return Entity
        Catch ex As Exception
            Throw New Exception(String.Format("error al cargar la Notificacion '{0}'", ex.Message))
        End Try
    End Function


    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info) As Integer
        Try
            ' A Nothing entity is rejected before CreateFieldValue dereferences it, and the
            ' rejection is wrapped like any other insert failure.
            If EntityObject Is Nothing Then Throw New Exception("No se ha asignado una instancia al objeto")

            ' Book-route insert: the layer receives the book name, not a table name, and its
            ' integer result is returned unchanged.
            Return Functions.InsertinBook(BookName, CreateFieldValue(EntityObject), Nothing, Me.ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format("Error al insertar el registro en la Notificacion.{0}", ex.Message)
            ' Each Insert and Update failure is also written to the console before the wrapped
            ' exception is thrown.
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal ConnectionString As String) As Integer
        Try
            ' Direct-SQL insert that builds one batch: the INSERT followed by a SELECT of the new
            ' identity.
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then
                Dim sqlScript As New System.Text.StringBuilder("insert into notificacion")
                sqlScript.AppendLine()
                sqlScript.AppendLine("(estado_registro,fecha_creacion,fecha_actualizacion,usuario_creacion,usuario_actualizacion")
                ' {0} fills both usuario_creacion and usuario_actualizacion with the current
                ' user's initials. estado_registro is always 1, and both dates come from GETDATE().
                ' {7}, {8} and {12} are written unquoted as numbers, with AttachResult as 1 or 0.
                ' SendingMethod is stored as its enum name, which GetEntityHeader maps back.
                sqlScript.AppendFormat(
                ",Notificacion_Codigo,Proceso_Codigo,Nombre,Descripcion,Id_Medio_Envio,Plantilla_Envio,Variable_Id,Adjunta_Resultado,Campos_Tabla,Remitente,Regla_Envio,Numero_registros_detalle,Campos_tabla_detalle,Campos_agrupacion_tabla_detalle) " &
                 "Values (1, GETDATE(),GETDATE(),'{0}','{0}','{1}','{2}','{3}','{4}','{5}','{6}',{7},{8},'{9}','{10}','{11}',{12},'{13}','{14}'", EscapeSql([GLOBAL].gUsuario.Iniciales), EscapeSql(EntityObject.NotificationCode), EscapeSql(EntityObject.ProcessCode), EscapeSql(EntityObject.Name), EscapeSql(EntityObject.Description), EntityObject.SendingMethod.ToString(), EscapeSql(EntityObject.EmailTemplateName), EntityObject.VariableId, If(EntityObject.AttachResult, 1, 0), EscapeSql(EntityObject.TableFields), EscapeSql(EntityObject.Sender), EscapeSql(EntityObject.SendingRule), EntityObject.NumberFieldsToDisplay, EscapeSql(EntityObject.TableFieldsdetails), EscapeSql(EntityObject.GroupFieldDetails))
                ' The column list opened above is closed by the ")" on its own line, and the empty
                ' line that follows separates it from the SELECT in the same batch.
                sqlScript.AppendLine()
                sqlScript.AppendLine(")")
                sqlScript.AppendLine(String.Empty)
                ' SCOPE_IDENTITY returns the identity value generated by the INSERT in this batch
                ' and scope; CInt converts that numeric result into the returned Id.
                sqlScript.AppendLine("select SCOPE_IDENTITY()")
                Return CInt(SqlHelper.ExecuteScalar(sqlScript.ToString(), ConnectionString))
            End If
            ' Reached both when EntityObject is Nothing and when ConnectionExistsDbMinetra is not
            ' True; both cases give the same message.
            Throw New Exception("No se ha asignado una instancia al objeto")
        Catch ex As Exception
            Dim msg As String = String.Format("Error al insertar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Book-route insert that runs through the caller's CLS_SqlCommandWithTransaction instead of a
    ''' connection string.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal Transact As CLS_SqlCommandWithTransaction) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No se ha asignado una instancia al objeto")
            Return Functions.InsertinBook(BookName, CreateFieldValue(EntityObject), Nothing, Transact)
        Catch ex As Exception
            Dim msg As String = String.Format("Error al insertar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same SQL as the connection-string overload but executes it on Transact.Connection
    ''' inside Transact, so the new row commits or rolls back with the caller's transaction.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal Transact As System.Data.SqlClient.SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then
                Dim sqlScript As New System.Text.StringBuilder("insert into notificacion")
                sqlScript.AppendLine()
                sqlScript.AppendLine("(estado_registro,fecha_creacion,fecha_actualizacion,usuario_creacion,usuario_actualizacion")
                sqlScript.AppendFormat(
                ",Notificacion_Codigo,Proceso_Codigo,Nombre,Descripcion,Id_Medio_Envio,Plantilla_Envio,Variable_Id,Adjunta_Resultado,Campos_Tabla,Remitente,Regla_Envio,Numero_registros_detalle,Campos_tabla_detalle,Campos_agrupacion_tabla_detalle) " &
                 "Values (1, GETDATE(),GETDATE(),'{0}','{0}','{1}','{2}','{3}','{4}','{5}','{6}',{7},{8},'{9}','{10}','{11}',{12},'{13}','{14}'", EscapeSql([GLOBAL].gUsuario.Iniciales), EscapeSql(EntityObject.NotificationCode), EscapeSql(EntityObject.ProcessCode), EscapeSql(EntityObject.Name), EscapeSql(EntityObject.Description), EntityObject.SendingMethod.ToString(), EscapeSql(EntityObject.EmailTemplateName), EntityObject.VariableId, If(EntityObject.AttachResult, 1, 0), EscapeSql(EntityObject.TableFields), EscapeSql(EntityObject.Sender), EscapeSql(EntityObject.SendingRule), EntityObject.NumberFieldsToDisplay, EscapeSql(EntityObject.TableFieldsdetails), EscapeSql(EntityObject.GroupFieldDetails))
                sqlScript.AppendLine()
                sqlScript.AppendLine(")")
                sqlScript.AppendLine(String.Empty)
                sqlScript.AppendLine("select SCOPE_IDENTITY()")
                Return CInt(SqlHelper.ExecuteScalar(sqlScript.ToString(), Transact.Connection, Transact))
            End If
            ' As in the connection-string overload, a Nothing entity and a flag that is not True
            ' both reach this same message.
            Throw New Exception("No se ha asignado una instancia al objeto")
        Catch ex As Exception
            Dim msg As String = String.Format("Error al insertar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' The field list from CreateFieldValue has no Id entry; the record to change is identified by
    ''' EntityObject.Id, passed separately to UpdateinBook.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No se ha asignado una instancia al objeto")
            Return Functions.UpdateinBook(BookName, CreateFieldValue(EntityObject), Nothing, EntityObject.Id, Me.ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format("Error al actualizar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal ConnectionString As String) As Integer
        Try
            ' Rewrites every editable column plus Usuario_Actualizacion. The statement sets
            ' neither fecha_actualizacion nor estado_registro, so a soft-deleted row stays
            ' soft-deleted after an update.
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                Dim ExecuteQuery As New System.Text.StringBuilder()

                ' Numeric placeholders {8}, {9}, {11} and {15} are unquoted; e.g. AttachResult
                ' False and Id 42 give "Adjunta_Resultado = 0" and "where Id_Notificacion = 42".
                ExecuteQuery.AppendFormat("Update notificacion Set Notificacion_Codigo = '{0}', Proceso_Codigo = '{1}', Nombre = '{2}', Descripcion = '{3}' , Id_Medio_Envio = '{4}', " _
                                       & "Plantilla_Envio = '{5}', Remitente = '{6}',Regla_Envio = '{7}', Variable_Id = {8}, Adjunta_Resultado = {9}, Campos_Tabla = '{10}', Numero_registros_detalle = {11}, " _
                                       & "Campos_tabla_detalle = '{12}', Campos_agrupacion_tabla_detalle = '{13}', Usuario_Actualizacion = '{14}' " _
                                       & "where Id_Notificacion = {15}",
                                        EscapeSql(EntityObject.NotificationCode), EscapeSql(EntityObject.ProcessCode), EscapeSql(EntityObject.Name), EscapeSql(EntityObject.Description), EntityObject.SendingMethod.ToString(), EscapeSql(EntityObject.EmailTemplateName),
                                        EscapeSql(EntityObject.Sender), EscapeSql(EntityObject.SendingRule), EntityObject.VariableId, If(EntityObject.AttachResult, 1, 0), EscapeSql(EntityObject.TableFields), EntityObject.NumberFieldsToDisplay, EscapeSql(EntityObject.TableFieldsdetails),
                                        EscapeSql(EntityObject.GroupFieldDetails), EscapeSql([GLOBAL].gUsuario.Iniciales), EntityObject.Id)
                ' Returns the affected-row count, so 0 means no row had that Id; that case is not
                ' raised as an error.
                Return SqlHelper.ExecuteNonQuery(ExecuteQuery.ToString(), ConnectionString)
            End If
            Throw New Exception("No se ha asignado una instancia al objeto")
        Catch ex As Exception
            Dim msg As String = String.Format("Error al actualizar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function


    ''' <summary>
    ''' Book-route update within the caller's CLS_SqlCommandWithTransaction, keyed by
    ''' EntityObject.Id as in the connection-string version.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal Transact As CLS_SqlCommandWithTransaction) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No se ha asignado una instancia al objeto")
            Return Functions.UpdateinBook(BookName, CreateFieldValue(EntityObject), Nothing, EntityObject.Id, Transact)
        Catch ex As Exception
            Dim msg As String = String.Format("Error al actualizar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Same UPDATE text as the connection-string overload, executed on the transaction's connection
    ''' so it is part of the caller's unit of work.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Notificacion_Info, ByVal Transact As SqlClient.SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not EntityObject Is Nothing) Then

                Dim ExecuteQuery As New System.Text.StringBuilder()

                ExecuteQuery.AppendFormat("Update notificacion Set Notificacion_Codigo = '{0}', Proceso_Codigo = '{1}', Nombre = '{2}', Descripcion = '{3}' , Id_Medio_Envio = '{4}', " _
                                       & "Plantilla_Envio = '{5}', Remitente = '{6}',Regla_Envio = '{7}', Variable_Id = {8}, Adjunta_Resultado = {9}, Campos_Tabla = '{10}', Numero_registros_detalle = {11}, " _
                                       & "Campos_tabla_detalle = '{12}', Campos_agrupacion_tabla_detalle = '{13}', Usuario_Actualizacion = '{14}' " _
                                       & "where Id_Notificacion = {15}",
                                        EscapeSql(EntityObject.NotificationCode), EscapeSql(EntityObject.ProcessCode), EscapeSql(EntityObject.Name), EscapeSql(EntityObject.Description), EntityObject.SendingMethod.ToString(), EscapeSql(EntityObject.EmailTemplateName),
                                        EscapeSql(EntityObject.Sender), EscapeSql(EntityObject.SendingRule), EntityObject.VariableId, If(EntityObject.AttachResult, 1, 0), EscapeSql(EntityObject.TableFields), EntityObject.NumberFieldsToDisplay, EscapeSql(EntityObject.TableFieldsdetails),
                                        EscapeSql(EntityObject.GroupFieldDetails), EscapeSql([GLOBAL].gUsuario.Iniciales), EntityObject.Id)
                ' The affected-row count is returned as is, so 0 means no row with that Id exists.
                Return SqlHelper.ExecuteNonQuery(ExecuteQuery.ToString(), Transact.Connection, Transact, 0)
            End If
            Throw New Exception("No se ha asignado una instancia al objeto")
        Catch ex As Exception
            Dim msg As String = String.Format("Error al actualizar el registro en la Notificacion.{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the column/value list used by the book-based Insert and Update. Integers are passed
    ''' as text, e.g. VariableId 5 becomes "5". Clave, Texto and Numero tell the book layer how to
    ''' treat each value.
    ''' </summary>
    Private Function CreateFieldValue(ByVal o As EntityObjects.InternalBooks.CLS_Notificacion_Info) As Generic.List(Of CLS_FieldValues)
        Try
            ' Entries are added in a fixed order, and each one pairs a column name with its value
            ' as text.
            Dim FieldsValues As New Generic.List(Of CLS_FieldValues)
            With o
                FieldsValues.Add(New CLS_FieldValues("Notificacion_Codigo", .NotificationCode, ModEnums.FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues("Proceso_Codigo", .ProcessCode, ModEnums.FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues("Nombre", .Name, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Descripcion", .Description, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Id_Medio_Envio", .SendingMethod.ToString(), ModEnums.FieldType.Clave))
                FieldsValues.Add(New CLS_FieldValues("Plantilla_Envio", .EmailTemplateName, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Remitente", .Sender, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Regla_Envio", .SendingRule, ModEnums.FieldType.Texto))
                ' CStr on a Boolean gives "True" or "False", unlike the direct-SQL overloads,
                ' which write 1 or 0 for this column.
                FieldsValues.Add(New CLS_FieldValues("Adjunta_Resultado", CStr(.AttachResult), ModEnums.FieldType.SiNo))
                FieldsValues.Add(New CLS_FieldValues("Campos_Tabla", .TableFields, ModEnums.FieldType.Texto))
                ' Numbers become their text form, e.g. NumberFieldsToDisplay 0 becomes "0", so an
                ' unset count is still sent as a value.
                FieldsValues.Add(New CLS_FieldValues("Variable_Id", CStr(.VariableId), ModEnums.FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues("Numero_registros_detalle", CStr(.NumberFieldsToDisplay), ModEnums.FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues("Campos_tabla_detalle", .TableFieldsdetails, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues("Campos_agrupacion_tabla_detalle", .GroupFieldDetails, ModEnums.FieldType.Texto))
            End With
            Return FieldsValues
        Catch ex As Exception
            Throw New Exception(String.Format("error al crear la lista de valores de la Notificacion '{0}'", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Physically deletes the rows for a code, first from notificacion_comp and then from
    ''' notificacion, in one batch on the caller's transaction. Unlike the other direct overloads,
    ''' it checks neither the connection flag nor a blank code.
    ''' </summary>
    Public Function Delete(ByVal NotificationCode As String, ByVal Transact As System.Data.SqlClient.SqlTransaction) As Boolean
        Try
            Dim sqlScript As New System.Text.StringBuilder()

            ' The trailing space keeps this statement apart from the next one when both are
            ' appended into a single batch string.
            sqlScript.AppendFormat("DELETE From notificacion_comp where Notificacion_Codigo='{0}' ", EscapeSql(NotificationCode))

            sqlScript.AppendFormat("DELETE From notificacion where Notificacion_Codigo='{0}'", EscapeSql(NotificationCode))

            SqlHelper.ExecuteNonQuery(sqlScript.ToString(), Transact.Connection, Transact, 0)
            ' True only means the batch ran without an exception; the number of deleted rows is
            ' not checked, so an unknown code also returns True.
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("error al eliminar la Notificacion '{0}'", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Soft delete: marks rows with Accion 'D' and records who changed them, instead of removing
    ''' them. When the flag is not True or the code is blank, nothing runs and the method ends
    ''' without a Return, so it yields False, the Boolean default.
    ''' </summary>
    Public Function DeleteDbMinetra(ByVal NotificationCode As String, ByVal Transact As System.Data.SqlClient.SqlTransaction) As Boolean
        Try

            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.True AndAlso Not String.IsNullOrWhiteSpace(NotificationCode)) Then
                Dim sqlScript As New System.Text.StringBuilder()

                ' notificacion_comp rows only get Accion and usuario_actualizacion changed; only
                ' the notificacion row also gets Estado_Registro set to 0.
                sqlScript.AppendFormat("UPDATE notificacion_comp SET Accion = 'D', usuario_actualizacion = '{0}' where Notificacion_Codigo='{1}' ", EscapeSql([GLOBAL].gUsuario.Iniciales), EscapeSql(NotificationCode))

                sqlScript.AppendFormat("UPDATE notificacion SET Estado_Registro = 0, Accion = 'D', usuario_actualizacion = '{0}'  where Notificacion_Codigo='{1}'", EscapeSql([GLOBAL].gUsuario.Iniciales), EscapeSql(NotificationCode))

                ' Both UPDATE statements run as one batch inside Transact, so they commit or roll
                ' back together with the caller's other work.
                SqlHelper.ExecuteNonQuery(sqlScript.ToString(), Transact.Connection, Transact, 0)
                Return True
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("error al eliminar la Notificacion '{0}'", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty string and doubles each single quote, e.g. it's becomes it''s. A
    ''' Nothing property is therefore written as an empty quoted string, never as NULL.
    ''' </summary>
    Private Shared Function EscapeSql(ByVal value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

End Class
End Namespace
