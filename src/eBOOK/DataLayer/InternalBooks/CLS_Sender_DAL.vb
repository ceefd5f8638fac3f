' Reads, inserts and updates sender records through two parallel families of overloads. The
' overloads without a connection argument use the instance ConnectionString. For reads they either
' resolve a header table through CLS_MAESTRA or query the table named by BookName. For writes they
' hand a field list from GetEntityObjectforFields to Functions.InsertinBook or UpdateinBook. The
' overloads that take a connection string or a SqlTransaction build SQL text against
' Remitentes_Lote themselves, passing each string value through SqlText, and do work only when
' [GLOBAL].ConnectionExistsDbMinetra equals eBoolean.Si. Errors in the data methods are caught and
' rethrown as a new Exception whose message embeds the original message.
Imports System.Data.SqlClient
Imports System.Text

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.InternalBooks
''' <summary>
''' Remitente del lote
'''</summary>
Public Class CLS_Sender_DAL

#Region "Propiedades"

    ''' <summary>
    ''' Nombre del libro
    ''' </summary>
    Public Const BookName As String = "Sender"

    ''' <summary>
    ''' Used by every overload that has no connection argument. The overloads that do take a
    ''' ConnectionString parameter shadow this property, so inside them the property is never read.
    ''' </summary>
    Public Property ConnectionString As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' Both checks guard the assignment: a Nothing CONFIG or an empty SystemConnectionString
        ' leaves the property Nothing until a caller assigns it.
        If ([GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

#End Region

#Region "Métodos públicos"

#Region "Get"
    ''' <summary>
    ''' Obtiene una entidad a partir de la llave primaría
    ''' </summary>
    ''' <param name="Id">Llave primaria</param>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.InternalBooks.CLS_Sender_Info
        Try
            ' The lookup object gets the same connection string as this instance, so the
            ' table-name lookup and the row query run against the same database.
            Dim oDAL_CLS_MAESTRA As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim headerTable As String = oDAL_CLS_MAESTRA.GetHeaderTableName(BookName)
            ' This throw is caught by the outer Catch and wrapped, so the caller sees
            ' "CLS_Sender_DAL_Exception: GetEntityObject(Id As Integer)...No se
            ' encontro...Sender".
            If String.IsNullOrWhiteSpace(headerTable) Then
                Throw New Exception(String.Format("No se encontro...{0}", BookName))
            End If

            ' Id is an Integer, so it is formatted as a bare number: with a resolved table T and
            ' Id 7 the text is SELECT * FROM T WHERE Id=7. Only the first returned row is mapped.
            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Id={1}", headerTable, Id), ConnectionString)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Return GetEntityObjectfromDataRow(dt.Rows(0))
            Else
                ' Nothing means either no row or no table from the helper; callers must check for
                ' it before use.
                Return Nothing
            End If
        Catch ex As Exception
            ' The two-argument overload uses the same message text, so the message alone does not
            ' say which overload failed.
            Throw New Exception(String.Format("CLS_Sender_DAL_Exception: GetEntityObject(Id As Integer)...{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene una entidad a partir de la llave primaría
    ''' </summary>
    ''' <param name="Id">Llave primaria</param>
    ''' <param name="ConnectionString">Cadena de conexión</param>
    Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As EntityObjects.InternalBooks.CLS_Sender_Info
        Try
            ' When the flag is anything other than Si, no query runs and Nothing is returned,
            ' which the caller cannot tell apart from a missing row.
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) Then
                ' The table name is fixed here instead of being resolved through CLS_MAESTRA as in
                ' the single-argument overload.
                Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM Remitentes_Lote WHERE Id={0}", Id), ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObjectfromDataRow(dt.Rows(0))
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("CLS_Sender_DAL_Exception: GetEntityObject(Id As Integer)...{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    '''     Recupera todos los registros de la tabla y los retorna en un datatable
    ''' </summary>
    Public Function GetSenders() As DataTable
        Try
            ' The table name is BookName itself, not a resolved header table. An empty result is
            ' turned into Nothing, so callers must test for Nothing rather than for zero rows.
            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", BookName), ConnectionString)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("Error obteniendo tabla de remitentes: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    '''     Recupera todos los registros de la tabla y los retorna en un datatable
    ''' </summary>
    ''' <param name="ConnectionString">Cadena de conexión</param>
    Public Function GetSenders(ByVal ConnectionString As String) As DataTable
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) Then
                ' Unlike the parameterless overload, the helper's table is returned as is,
                ' including when it has no rows.
                Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT *  FROM Remitentes_Lote"), ConnectionString)
            End If

            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("Error obteniendo tabla de remitentes: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtienen el ID de un remitente
    ''' </summary>
    ''' <param name="Code">Codigo del remitente</param>
    Public Function GetId(ByVal Code As String) As Integer
        Try
            ' A Nothing, empty or whitespace code skips the query and falls through to 0, the same
            ' value returned when no row matches.
            If Not String.IsNullOrWhiteSpace(Code) Then
                ' SqlText doubles apostrophes inside the literal: a code AB'C is sent as Code =
                ' 'AB''C'.
                Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Code = '{1}'", BookName, SqlText(Code)), ConnectionString)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' The Id column is converted through its text form with Integer.Parse. If
                    ' several rows share the code, only the first one returned is used.
                    Return Integer.Parse(dt.Rows(0)("Id").ToString())
                End If
            End If

            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener ID del remitente: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtienen el ID de un remitente
    ''' </summary>
    ''' <param name="Code">Codigo del remitente</param>
    ''' <param name="ConnectionString">Cadena de conexión</param>
    Public Function GetId(ByVal Code As String, ByVal ConnectionString As String) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) Then
                If Not String.IsNullOrWhiteSpace(Code) Then
                    ' Same lookup as the one-argument overload, but against the fixed table and
                    ' only when the global flag is Si.
                    Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Code = '{1}'", "Remitentes_Lote", SqlText(Code)), ConnectionString)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Return Integer.Parse(dt.Rows(0)("Id").ToString())
                    End If
                End If
            End If

            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener ID del remitente: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtienen el ID de un remitente
    ''' </summary>
    ''' <param name="Code">Codigo del remitente</param>
    ''' <param name="Transact">Transacción</param>
    Public Function GetId(ByVal Code As String, ByVal Transact As SqlClient.SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) Then
                If Not String.IsNullOrWhiteSpace(Code) Then
                    ' The query runs on Transact.Connection within Transact, so Transact must not
                    ' be Nothing. A Nothing transaction raises a NullReferenceException here,
                    ' which the Catch wraps.
                    Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Code = '{1}'", "Remitentes_Lote", SqlText(Code)), Transact.Connection, Transact)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Return Integer.Parse(dt.Rows(0)("Id").ToString())
                    End If
                End If
            End If

            Return 0
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener ID del remitente: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el objeto entidad a partir de una varible DataRow 
    ''' </summary>
    ''' <param name="dr">DataRow</param>
    Private Function GetEntityObjectfromDataRow(ByVal dr As DataRow) As EntityObjects.InternalBooks.CLS_Sender_Info
        Try
            ' A Nothing row maps to Nothing instead of an empty entity.
            If dr Is Nothing Then Return Nothing

            Dim oC_EntityObject As New EntityObjects.InternalBooks.CLS_Sender_Info

            With oC_EntityObject
                ' DBNull columns are skipped, leaving the entity's default values. Each value is
                ' assigned from Object by implicit conversion. A row without one of these four
                ' columns makes the indexer throw, and that error is wrapped below.
                If Not IsDBNull(dr("Id")) Then .Id = dr("Id")
                If Not IsDBNull(dr("Code")) Then .Code = dr("Code")
                If Not IsDBNull(dr("Email")) Then .Email = dr("Email")
                If Not IsDBNull(dr("Description")) Then .Description = dr("Description")
            End With

            Return oC_EntityObject
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener objeto Remitente de la DB:{0}...", ex.Message))
        End Try
    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Inserta un registro en la tabla y retorna el ID del registro insertado
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información de Remitente</param>
    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info) As Integer
        Try

            ' Thrown inside the Try, so the message reaches the caller wrapped in the "Error al
            ' insertar" text.
            If EntityObject Is Nothing Then Throw New Exception("No se definió el objeto Remitente que desea insertar.")

            ' Returns the Integer that InsertinBook produces, using the field list built from the
            ' entity; no audit column is added here.
            Return Functions.InsertinBook(BookName, GetEntityObjectforFields(EntityObject), Nothing, ConnectionString)

        Catch ex As Exception
            Dim sError As String = String.Format("Error al insertar objeto Remitente en la DB:{0}...", ex.Message)
            ' The message is written to the console before being rethrown, so each failed insert
            ' leaves a console line.
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un registro en la tabla y retorna el ID del registro insertado
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información del remitente</param>
    ''' <param name="ConnectionString">Cadena de conexión</param>
    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info, ByVal ConnectionString As String) As Integer
        Try
            ' If the flag is not Si, execution falls to the throw below, even when an entity was
            ' supplied, and reports it as undefined.
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) AndAlso EntityObject IsNot Nothing Then

                ' The column list and VALUES list line up by position: Creado_Nombre gets the
                ' current user's initials, then Code, Email and Description from the entity.
                Dim sbQuery As New StringBuilder("INSERT INTO Remitentes_Lote(")


                sbQuery.AppendLine()
                sbQuery.AppendLine("Creado_Nombre,")
                sbQuery.AppendFormat("Code,Email,[Description]) VALUES ('{0}','{1}','{2}','{3}')",
                         SqlText([GLOBAL].gUsuario.Iniciales), SqlText(EntityObject.Code), SqlText(EntityObject.Email), SqlText(EntityObject.Description))
                sbQuery.AppendLine()
                ' A second statement returns the new identity value as int. ExecuteScalar's result
                ' is then converted implicitly to the Integer return value.
                sbQuery.AppendLine(";SELECT CAST(scope_identity() AS int)")
                sbQuery.AppendLine("")
                sbQuery.AppendLine("")

                Return DataAccess.SqlHelper.ExecuteScalar(sbQuery.ToString(), ConnectionString)

            End If

            ' Reached only when the guard above is false, because the successful path returns
            ' inside the If.
            Throw New Exception("No se definió el objeto Remitente que desea insertar.")

        Catch ex As Exception
            Dim sError As String = String.Format("Error al insertar objeto Remitente en la DB:{0}...", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un registro en la tabla y retorna el ID del registro insertado
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información del remitente</param>
    ''' <param name="Transact">Transacción</param>
    Public Function Insert(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info, ByVal Transact As SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) AndAlso EntityObject IsNot Nothing Then

                ' Same statement as the connection-string overload; only the execution target
                ' differs.
                Dim sbQuery As New StringBuilder("INSERT INTO Remitentes_Lote(")


                sbQuery.AppendLine()
                sbQuery.AppendLine("Creado_Nombre,")
                sbQuery.AppendFormat("Code,Email,[Description]) VALUES ('{0}','{1}','{2}','{3}')",
                         SqlText([GLOBAL].gUsuario.Iniciales), SqlText(EntityObject.Code), SqlText(EntityObject.Email), SqlText(EntityObject.Description))
                sbQuery.AppendLine()
                sbQuery.AppendLine(";SELECT CAST(scope_identity() AS int)")
                sbQuery.AppendLine("")
                sbQuery.AppendLine("")

                ' Runs on the transaction's connection within Transact, so the insert and the
                ' identity read commit or roll back with the rest of that transaction. The final 0
                ' is passed through to the helper unchanged.
                Return DataAccess.SqlHelper.ExecuteScalar(sbQuery.ToString(), Transact.Connection, Transact, 0)

            End If

            Throw New Exception("No se definió el objeto Remitente que desea insertar.")

        Catch ex As Exception
            Dim sError As String = String.Format("Error al insertar objeto Remitente en la DB:{0}...", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Actualiza un registro en la tabla
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información del remitente</param>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info) As Integer
        Try
            ' Rejects a Nothing entity before EntityObject.Id is read on the next line.
            If EntityObject Is Nothing Then Throw New Exception("No se definió el objeto Remitente que desea insertar.")
            ' The entity's Id is passed separately from the field list, because
            ' GetEntityObjectforFields does not include Id.
            Return Functions.UpdateinBook(BookName, GetEntityObjectforFields(EntityObject), Nothing, EntityObject.Id, ConnectionString)
        Catch ex As Exception
            Dim sError As String = String.Format("Error al actualizar objeto Remitente en la DB:{0}...", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un registro en la tabla
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información del remitente</param>
    ''' <param name="ConnectionString">Cadena de conexión</param>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info, ByVal ConnectionString As String) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) AndAlso EntityObject IsNot Nothing Then

                Dim sbQuery As New StringBuilder
                ' Only Modificado_Nombre is stamped with the user's initials; Creado_Nombre is
                ' left as it was. Id is formatted as a number, so Id 12 gives WHERE Id = 12. The
                ' helper's ExecuteNonQuery result is returned as is.
                sbQuery.AppendFormat("UPDATE Remitentes_Lote SET Code = '{0}',Email = '{1}', [Description] = '{2}', Modificado_Nombre = '{3}' WHERE Id = {4}",
                                     SqlText(EntityObject.Code), SqlText(EntityObject.Email), SqlText(EntityObject.Description), SqlText([GLOBAL].gUsuario.Iniciales), EntityObject.Id)

                Return DataAccess.SqlHelper.ExecuteNonQuery(sbQuery.ToString(), ConnectionString)

            End If

            ' As in Insert, this also fires when the global flag is not Si, not only for a Nothing
            ' entity.
            Throw New Exception("No se definió el objeto Remitente que desea insertar.")

        Catch ex As Exception
            Dim sError As String = String.Format("Error al actualizar objeto Remitente en la DB:{0}...", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un registro en la tabla
    ''' </summary>
    ''' <param name="EntityObject">Objeto con la información del remitente</param>
    ''' <param name="Transact">Transacción</param>
    Public Function Update(ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info, ByVal Transact As SqlTransaction) As Integer
        Try
            If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.Si) AndAlso EntityObject IsNot Nothing Then

                Dim sbQuery As New StringBuilder
                sbQuery.AppendFormat("UPDATE Remitentes_Lote SET Code = '{0}',Email = '{1}', [Description] = '{2}', Modificado_Nombre = '{3}' WHERE Id = {4}",
                                     SqlText(EntityObject.Code), SqlText(EntityObject.Email), SqlText(EntityObject.Description), SqlText([GLOBAL].gUsuario.Iniciales), EntityObject.Id)

                ' Runs within Transact, so the update is committed or rolled back with the
                ' caller's transaction. A Nothing Transact fails here and is wrapped by the Catch.
                Return DataAccess.SqlHelper.ExecuteNonQuery(sbQuery.ToString(), Transact.Connection, Transact, 0)
            End If
            Throw New Exception("No se definió el objeto Remitente que desea insertar.")
        Catch ex As Exception
            Dim sError As String = String.Format("Error al actualizar objeto Remitente en la DB:{0}...", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function

#End Region

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Builds the name/value/type list used by InsertinBook and UpdateinBook. Code is tagged Clave,
    ''' and Email and Description are tagged Texto. Id and the audit columns are not part of the
    ''' list.
    ''' </summary>
    Private Function GetEntityObjectforFields( _
        ByVal EntityObject As EntityObjects.InternalBooks.CLS_Sender_Info) As System.Collections.Generic.List(Of _
        CoreFoundation.Common.DataLayer.CLS_FieldValues)
        Try

            Dim fields As New List(Of CLS_FieldValues)


            With EntityObject
                fields.Add(New CLS_FieldValues("Code", .Code, ModEnums.FieldType.Clave))
                fields.Add(New CLS_FieldValues("Email", .Email, ModEnums.FieldType.Texto))
                fields.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))

            End With

            Return fields
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener objeto Remitente de la DB:{0}...", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Nothing comes back as Nothing. String.Format and AppendFormat render a Nothing argument as
    ''' an empty string, so a Nothing Email is written as '' and not as NULL.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return Nothing
        ' Doubling each apostrophe keeps the value inside its surrounding quotes: it's becomes
        ' it''s.
        Return Value.Replace("'", "''")
    End Function
#End Region

End Class
End Namespace
