' Reads and writes process-control records (execution key, start and end dates, and the finished,
' notification-sent and multi-company flags) held under ControlProcesos. There are two access
' paths. Overloads without a connection-string argument use the ConnectionString property; they go
' through Functions.InsertinBook and Functions.UpdateinBook, or through a header table name looked
' up via CLS_MAESTRA. Overloads that take a connection string run hand-built SQL against the
' ControlProcesos table, and only when ConnectionExistsDbMinetra equals eBoolean.True. Rows come
' back through convertToEntityObject, entities go out through convertToFieldsValues, and keys and
' user initials placed in SQL pass through SqlText first.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Functions
Imports LORVAVEX.CLS_ENUMERATORS
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing

#Region "CLS_ControlProceso"

Namespace eBOOK.DataLayer.InternalBooks
''' <summary>
''' Clase CLS_ControlProceso que representa un tipo de DATOS.
''' </summary>
Public Class CLS_ControlProceso_DAL

#Region "Constantes"

    ''' <summary>
    ''' Book name handed to Functions.InsertinBook and Functions.UpdateinBook; GetEntityObject(Id)
    ''' repeats the same text as a literal instead of using this constant.
    ''' </summary>
    Public Const BookName As String = "ControlProcesos"

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Used by every overload that has no connection-string argument; the overloads that take one
    ''' use their parameter, which shadows this property.
    ''' </summary>
    Public Property ConnectionString As String

#End Region

#Region "Constructor"

    Sub New()
        ' Left as Nothing when the global configuration is missing or its connection string is
        ' empty, and the property-based overloads then run with Nothing.
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Obtiene un nuevo objeto CLS_ControlProceso_Info dado un identificador único (Id)
    ''' </summary>
    ''' <param name="Id">Identificador único del objeto CLS_ControlProceso_Info que debe obtenerse</param>
    ''' <returns>Un objeto CLS_ControlProceso_Info a partir de los valores almacenados en la base de datos</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ControlProceso_Info
        Try
            ' The physical table name is resolved at run time from the header table registered for
            ' the book, unlike the other overloads, which name ControlProcesos directly.
            Dim tableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName("ControlProcesos")
            If String.IsNullOrWhiteSpace(tableName) Then
                ' Thrown inside the Try, so the handler below catches it and rethrows it with the
                ' load-error prefix.
                Throw New Exception(String.Format("No se encontró ", "ControlProcesos"))
            End If
            ' Id is an Integer, so only digits reach the SQL text; MultiCompany is not selected
            ' here.
            Dim rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT [Id], [ExecutionKey], [StartDate], [EndDate], [Finished], [NotificationSent] FROM {0} WITH(NOLOCK) WHERE [Id] = {1}", tableName, Id), Me.ConnectionString)

            ' Only the first row is used, and an empty result gives Nothing rather than an error.
            If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                Return convertToEntityObject(rows.Rows(0))
            Else
                Return Nothing
            End If
        Catch x As Exception
            ' The new exception carries only the message text of the one caught, not that
            ' exception itself.
            Throw New Exception(String.Format("Error al intentar cargar la entidad ControlProceso. {0}", x.Message))
        End Try
    End Function
    Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_ControlProceso_Info
        Try
            ' When ConnectionExistsDbMinetra is not True, no query runs and the function returns
            ' Nothing. It does not throw.
            If ConnectionExistsDbMinetra = eBoolean.True Then
                ' Uses the argument connection string and the fixed ControlProcesos table, not the
                ' looked-up header table.
                Dim rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT [Id], [ExecutionKey], [StartDate], [EndDate], [Finished], [NotificationSent] FROM ControlProcesos WITH(NOLOCK) WHERE [Id] = {0}", Id), ConnectionString)

                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                    Return convertToEntityObject(rows.Rows(0))
                Else
                    Return Nothing
                End If
            End If
        Catch x As Exception
            Throw New Exception(String.Format("Error al intentar cargar la entidad ControlProceso. {0}", x.Message))
        End Try
    End Function

    Public Function GetEntityObject(ByVal ExecutionKey As String) As CLS_ControlProceso_Info
        Try
            ' A Nothing, empty or whitespace key returns Nothing without querying.
            If Not String.IsNullOrWhiteSpace(ExecutionKey) Then
                ' SqlText doubles single quotes, so the key a'b is sent as 'a''b'; MultiCompany is
                ' selected here, unlike in the Id lookups.
                Dim rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT [Id], [ExecutionKey], [StartDate], [EndDate], [Finished], [NotificationSent], [MultiCompany] FROM ControlProcesos WITH(NOLOCK) WHERE [ExecutionKey] = '{0}'", SqlText(ExecutionKey)), ConnectionString)

                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                    Return convertToEntityObject(rows.Rows(0))
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch x As Exception
            Throw New Exception(String.Format("Error al intentar cargar la entidad ControlProceso. {0}", x.Message))
        End Try
    End Function
    Public Function GetEntityObject(ByVal ExecutionKey As String, ByVal ConnectionString As String) As CLS_ControlProceso_Info
        Try
            ' There is no blank-key check: a Nothing key makes SqlText return Nothing, which
            ' String.Format renders as empty, so the query matches ExecutionKey = ''. When the
            ' flag is not True, the function ends without a Return and yields Nothing.
            If ConnectionExistsDbMinetra = eBoolean.True Then
                Dim rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT [Id], [ExecutionKey], [StartDate], [EndDate], [Finished], [NotificationSent], [MultiCompany] FROM ControlProcesos WITH(NOLOCK) WHERE [ExecutionKey] = '{0}'", SqlText(ExecutionKey)), ConnectionString)

                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                    Return convertToEntityObject(rows.Rows(0))
                Else
                    Return Nothing
                End If
            End If
        Catch x As Exception
            Throw New Exception(String.Format("Error al intentar cargar la entidad ControlProceso. {0}", x.Message))
        End Try
    End Function

    Private Function convertToEntityObject(ByVal rw As DataRow) As CLS_ControlProceso_Info
        Try
            If rw Is Nothing Then Return Nothing
            Dim entity As CLS_ControlProceso_Info = New CLS_ControlProceso_Info
            With entity
                ' Each column is copied only when it is not DBNull, so a NULL column leaves that
                ' property at its default value.
                If Not IsDBNull(rw("Id")) Then .Id = CInt(rw("Id"))
                If Not IsDBNull(rw("ExecutionKey")) Then .ExecutionKey = CStr(rw("ExecutionKey"))
                If Not IsDBNull(rw("StartDate")) Then .StartDate = CDate(rw("StartDate"))
                If Not IsDBNull(rw("EndDate")) Then .EndDate = CDate(rw("EndDate"))
                If Not IsDBNull(rw("Finished")) Then .Finished = CBool(rw("Finished"))
                If Not IsDBNull(rw("NotificationSent")) Then .NotificationSent = CBool(rw("NotificationSent"))
                ' Checked for presence because the Id queries do not select MultiCompany; for
                ' their rows the property keeps its default.
                If rw.Table.Columns.Contains("MultiCompany") AndAlso Not IsDBNull(rw("MultiCompany")) Then .MultiCompany = CBool(rw("MultiCompany"))
            End With

            Return entity
        Catch x As Exception
            Throw New Exception(String.Format("Error al intentar convertir los datos restornados desde la base de datos hacia una entidad ControlProceso. {0}", x.Message))
        End Try
    End Function

    Private Shared Function SqlText(ByVal value As String) As String
        ' Nothing passes through unchanged; any other value has each single quote doubled (a'b
        ' becomes a''b) for use inside single-quoted SQL literals.
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function
#End Region

#Region "CRUD"

    ''' <summary>
    ''' Insert una nueva instancia del objeto CLS_ControlProceso_Info en el origen de datos
    ''' </summary>
    ''' <param name="EntityObject">Instancia del objeto CLS_ControlProceso_Info que debe registrarse en el origen de datos</param>
    Public Function Insert(ByVal EntityObject As CLS_ControlProceso_Info) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Sends the book name and the full field list to the book helper and returns its
                ' Integer result unchanged.
                Return Functions.InsertinBook(BookName, convertToFieldsValues(EntityObject), Nothing, ConnectionString)
            Else
                ' Caught by the handler below, which adds the INSERT prefix, writes the message to
                ' the console and throws again.
                Throw New Exception("La Entidad ControlProceso no puede ser nula.")
            End If
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar registrar (INSERT) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    Public Function Insert(ByVal EntityObject As CLS_ControlProceso_Info, ByVal ConnectionString As String) As Integer
        Try
            ' Proceeds only when the flag is True and the entity is set; if either condition
            ' fails, the same null-entity message is thrown.
            If ConnectionExistsDbMinetra = eBoolean.True AndAlso EntityObject IsNot Nothing Then
                Dim _sqlQuery = New System.Text.StringBuilder("INSERT INTO ControlProcesos (ExecutionKey, StartDate ")
                _sqlQuery.AppendLine()
                _sqlQuery.AppendLine(") VALUES (")

                ' The key goes through SqlText, and StartDate is written with the s sortable
                ' pattern (yyyy-MM-ddTHH:mm:ss), so the text does not depend on culture.
                _sqlQuery.AppendFormat("'{1}','{2}'", SqlText(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales), SqlText(EntityObject.ExecutionKey), EntityObject.StartDate.ToString("s"))
                _sqlQuery.AppendLine()
                _sqlQuery.AppendLine(") Select @@identity")
                _sqlQuery.AppendLine("")
                _sqlQuery.AppendLine("CloseConnection")
                ' The batch ends with SELECT @@identity, whose scalar result CInt turns into the
                ' returned new Id.
                Return CInt(SqlHelper.ExecuteScalar(_sqlQuery.ToString(), ConnectionString))
            Else
                Throw New Exception("La Entidad ControlProceso no puede ser nula.")
            End If
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar registrar (INSERT) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Update una instancia del objeto CLS_ControlProceso_Info en el origen de datos
    ''' </summary>
    ''' <param name="EntityObject">Instancia del objeto CLS_ControlProceso_Info que debe actualizarse en el origen de datos</param>
    Public Function Update(ByVal EntityObject As CLS_ControlProceso_Info) As Integer

        Try
            If EntityObject IsNot Nothing Then
                ' The row to change is chosen by the entity's Id, widened to Long for the helper;
                ' every field built by convertToFieldsValues is sent.
                Return Functions.UpdateinBook(BookName, convertToFieldsValues(EntityObject), Nothing, CLng(EntityObject.Id), ConnectionString)
            Else
                Throw New Exception("La Entidad ControlProceso no puede ser nula.")
            End If
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar actualizar (UPDATE) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function UpdateSend(ByVal Id As Integer) As Integer
        Try
            Dim _items As New List(Of CLS_FieldValues)

            ' Only NotificationSent is sent, as the text True from CStr(True) with the SiNo field
            ' type.
            _items.Add(New CLS_FieldValues("NotificationSent", CStr(True), FieldType.SiNo))
            Return Functions.UpdateinBook(BookName, _items, Nothing, CLng(Id), ConnectionString)
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar actualizar (UPDATE) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    Public Function UpdateSend(ByVal ExecutionKey As String, ByVal ConnectionString As String) As Integer
        Try
            If ConnectionExistsDbMinetra = eBoolean.True Then
                Dim _sqlQuery = New System.Text.StringBuilder
                ' Sets the flag on every row with this key rather than on one Id; the returned
                ' count is whatever SqlHelper.ExecuteNonQuery reports.
                _sqlQuery.AppendFormat("UPDATE ControlProcesos SET NotificationSent = 1 WHERE ExecutionKey = '{0}'", SqlText(ExecutionKey))

                Return SqlHelper.ExecuteNonQuery(_sqlQuery.ToString(), ConnectionString)
            Else
                ' Reached only when ConnectionExistsDbMinetra is not True.
                Throw New Exception("La Entidad ControlProceso no puede ser nula.")
            End If
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar actualizar (UPDATE) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_ControlProceso_Info, ByVal ConnectionString As String) As Integer

        Try

            If ConnectionExistsDbMinetra = eBoolean.True AndAlso EntityObject IsNot Nothing Then
                Dim _sqlQuery = New System.Text.StringBuilder
                ' Matches rows by ExecutionKey rather than Id and writes only LastUpdatedBy (the
                ' current user's initials) and NotificationSent (1 or 0 via IIf); Finished,
                ' EndDate and the other columns stay unchanged.
                _sqlQuery.AppendFormat("UPDATE ControlProcesos SET LastUpdatedBy = '{0}', NotificationSent = {1} WHERE ExecutionKey = '{2}'", SqlText(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales), IIf(EntityObject.NotificationSent, 1, 0), SqlText(EntityObject.ExecutionKey))
                Return SqlHelper.ExecuteNonQuery(_sqlQuery.ToString(), ConnectionString)
            Else
                Throw New Exception("La Entidad ControlProceso no puede ser nula.")
            End If
        Catch x As Exception
            Dim msg As String = String.Format("Error al intentar actualizar (UPDATE) la entidad ControlProceso. {0}", x.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Private Function convertToFieldsValues(ByVal EntityObject As CLS_ControlProceso_Info) As List(Of CLS_FieldValues)
        Try
            Dim _items As New List(Of CLS_FieldValues)
            ' Dates before this are treated as unset and left out, so an unassigned Date (year 1)
            ' is never sent.
            Dim DEFAULT_MINDATE As Date = New Date(1900, 1, 1)
            With EntityObject
                ' ExecutionKey is always included, typed Clave, even when it is Nothing.
                _items.Add(New CLS_FieldValues("ExecutionKey", .ExecutionKey, FieldType.Clave))
                ' CStr formats the date in the current culture, so the book helper receives
                ' culture-dependent text.
                If .StartDate >= DEFAULT_MINDATE Then _items.Add(New CLS_FieldValues("StartDate", CStr(.StartDate), FieldType.Fecha))
                If .EndDate >= DEFAULT_MINDATE Then _items.Add(New CLS_FieldValues("EndDate", CStr(.EndDate), FieldType.Fecha))
                ' Boolean fields are always included, as the text True or False.
                _items.Add(New CLS_FieldValues("Finished", CStr(.Finished), FieldType.SiNo))
                _items.Add(New CLS_FieldValues("NotificationSent", CStr(.NotificationSent), FieldType.SiNo))
                _items.Add(New CLS_FieldValues("MultiCompany", CStr(.MultiCompany), FieldType.SiNo))
            End With

            Return _items
        Catch x As Exception
            Throw New Exception(String.Format("Error al convertir la entidad en una lista de campos. {0}", x.Message))
        End Try
    End Function

#End Region

End Class
End Namespace
#End Region
