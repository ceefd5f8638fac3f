Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BussinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Catalogo
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BussinessLayer.InternalBooks


Namespace eBook.DataLayer.InternalBooks
''' <summary>
''' Data access for the iTriggersSQL book. Every member is Shared, and the physical table name is
''' looked up at run time from the book name instead of being written into most queries, so a
''' missing header table name shows up as a Nothing result or as an exception, depending on the
''' method.
''' </summary>
Public Class CLS_TriggersSQL_DAL


#Region "Variable name OF BOOK"

    ''' <summary>
    ''' This key is passed to GetHeaderTableName, InsertinBook and UpdateinBook to select this
    ''' book's table. UpdateSQLBDD_Trigger is the exception: it resolves the table of the book named
    ''' in BookNameTrigger instead.
    ''' </summary>
    Public Const BookName As String = "iTriggersSQL"

#End Region

#Region "Functions Get&Co"

#Region "Functions Get&Co"

    ''' <summary>
    ''' Permite obtener un DataTable con el ID, Nombre y Descripcion de la tabla creada de SQL
    ''' </summary>
    ''' <returns>DataTable Info de la tabla</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSimpleTableHelp() As DataTable

        ' Stays Nothing when GetHeaderTableName returns an empty name, so callers must handle a
        ' Nothing result as well as an empty table.
        Dim Datatable As DataTable = Nothing

        Try

            Dim HeaderTableName As String = GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(HeaderTableName) Then

                ' Only the four help columns are selected. The result cannot be fed to
                ' GetEntityObjects(Row), which also reads TriggerScript, BookNameTrigger and the
                ' three flag columns.
                Dim Str_Query = String.Format("select DataBse.Id, DataBse.Name,DataBse.Description, DataBse.Code from {0} as DataBse", HeaderTableName)

                Datatable = SqlHelper.ExecuteDatatable(Str_Query, CONFIG.CONN_STRING_BOOK)

            End If

        Catch ex As Exception
            ' The new exception carries only the message text of the caught one.
            Throw New Exception(ex.Message)
        End Try

        Return Datatable

    End Function

    ''' <summary>
    ''' La funcion GetEntityObjects obtiene la informacion del libro .Iniciada el 08/10/2018
    ''' </summary>
    ''' <param name="Row"></param>
    ''' <returns>CLS_TriggersSQL_Info</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEntityObjects(ByVal Row As DataRow) As CLS_TriggersSQL_Info

        ' Returned as Nothing when Row is Nothing. Any column that holds DBNull leaves its
        ' property at the default set by the CLS_TriggersSQL_Info constructor.
        Dim TriggersSQLInfoNew As CLS_TriggersSQL_Info = Nothing

        Try

            If Row IsNot Nothing Then

                TriggersSQLInfoNew = New CLS_TriggersSQL_Info()

                With TriggersSQLInfoNew

                    ' Row must contain all nine columns read below. A missing column makes the
                    ' indexer throw, and that error is rethrown with the "Entity Objects:" prefix.
                    If Not IsDBNull(Row("Id")) Then .Id = Row("Id")

                    If Not IsDBNull(Row("Name")) Then .Name = Row("Name")

                    If Not IsDBNull(Row("Description")) Then .Description = Row("Description")

                    If Not IsDBNull(Row("Code")) Then .Code = Row("Code")

                    If Not IsDBNull(Row("TriggerScript")) Then .TriggerScript = Row("TriggerScript")

                    If Not IsDBNull(Row("BookNameTrigger")) Then .BookNameTrigger = Row("BookNameTrigger")

                    If Not IsDBNull(Row("IsTriggerInserted")) Then .IsTriggerInserted = Row("IsTriggerInserted")

                    If Not IsDBNull(Row("IsTriggerUpdated")) Then .IsTriggerUpdated = Row("IsTriggerUpdated")

                    If Not IsDBNull(Row("IsTriggerDeleted")) Then .IsTriggerDeleted = Row("IsTriggerDeleted")

                End With

            End If

        Catch ex As Exception

            ' When this method is reached through GetEntityObjectsByCode or GetEntityObjects(Id),
            ' the caller's catch adds the prefix again. A failure here therefore surfaces as
            ' "Entity Objects: Entity Objects: <message>".
            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

        Return TriggersSQLInfoNew

    End Function

    ''' <summary>
    '''  Retorna una entidad de tipo TriggersSQLInfo por medio del campo Code
    ''' </summary>
    ''' <param name="Code"></param>
    ''' <returns>  CLS_TriggersSQL_Info     </returns>
    ''' <remarks></remarks>
    Public Shared Function GetEntityObjectsByCode(ByVal Code As String) As CLS_TriggersSQL_Info

        Dim TriggersSQLInfoNew As CLS_TriggersSQL_Info = Nothing

        Try

            ' The table name is resolved before Code is checked, so GetHeaderTableName runs even
            ' when the method then returns Nothing for an empty Code.
            Dim HeaderTableName As String = GetHeaderTableName(BookName)

            ' A Nothing or empty Code skips the query and returns Nothing without raising an
            ' error.
            If Not String.IsNullOrEmpty(Code) Then

                If Not String.IsNullOrEmpty(HeaderTableName) Then

                    ' Single quotes are doubled before the value is placed inside the literal. For
                    ' example, the code a'b becomes 'a''b'. If several rows share the code, only
                    ' the first returned row is mapped.
                    Dim datatable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where {1}='{2}'", HeaderTableName, "Code", Code.Replace("'", "''")), CONFIG.CONN_STRING_BOOK)

                    If datatable IsNot Nothing AndAlso datatable.Rows.Count > 0 Then

                        TriggersSQLInfoNew = GetEntityObjects(datatable.Rows(0))

                    End If

                Else

                    ' This exception is raised inside the Try block, so the catch below rethrows
                    ' it with the "Entity Objects:" prefix.
                    Throw New Exception(String.Format(MSG_TABLA_NO_EXISTE, HeaderTableName))

                End If

            End If

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

        Return TriggersSQLInfoNew

    End Function

    ''' <summary>
    ''' La funcion GetEntityObjects obtiene la informacion del libro .Iniciada el 08/10/2018
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <returns>CLS_TriggersSQL_Info</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEntityObjects(ByVal Id As Integer) As CLS_TriggersSQL_Info

        Dim TriggersSQLInfoNew As CLS_TriggersSQL_Info = Nothing

        Try

            Dim HeaderTableName As String = GetHeaderTableName(BookName)

            ' An Id of zero or less returns Nothing without a query. A positive Id that matches no
            ' row also returns Nothing.
            If Id > 0 Then

                If Not String.IsNullOrEmpty(HeaderTableName) Then

                    ' Id is an Integer, so it is formatted straight into the query without
                    ' quoting.
                    Dim datatable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where Id={1}", HeaderTableName, Id), CONFIG.CONN_STRING_BOOK)

                    If datatable IsNot Nothing AndAlso datatable.Rows.Count > 0 Then

                        TriggersSQLInfoNew = GetEntityObjects(datatable.Rows(0))

                    End If

                Else

                    Throw New Exception(String.Format(MSG_TABLA_NO_EXISTE, HeaderTableName))

                End If

            End If

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

        Return TriggersSQLInfoNew

    End Function

#End Region

#Region "HELP"


    ''' <summary>
    ''' La funcion GetSimpleHelpTable obtiene la informacion basica para la ayuda (Id, Code, Description)  del libro .Iniciada el 08/10/2018
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSimpleHelpTable_TriggersBDDSQL() As DataTable

        Dim DataTable As DataTable = Nothing

        Try

            Dim HeaderTableName As String = GetHeaderTableName(BookName)

            ' The header table name is only used as a gate here. The query itself names
            ' tTriggersSQL directly.
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' Lists only registered rows whose trimmed Name matches a trigger that exists in
                ' sys.triggers with a name starting with the four characters Cnx_. A row whose
                ' trigger was never created does not appear.
                Dim Str_Query = "select TriggersBDDSQL.Id,TriggersBDDSQL.Name from tTriggersSQL as TriggersBDDSQL where TRIM(TriggersBDDSQL.Name) IN (SELECT OBJECT_NAME(OBJECT_ID) as NAME FROM sys.triggers where SUBSTRING(OBJECT_NAME(OBJECT_ID),1,4)='Cnx_')"

                DataTable = SqlHelper.ExecuteDatatable(Str_Query, CONFIG.CONN_STRING_BOOK)
            End If

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

        Return DataTable

    End Function


#End Region


#End Region

#Region "Functions Set&Co"

    ''' <summary>
    ''' Permite la insercion de un Objeto TriggersSQLInfo en Base de Datps
    ''' </summary>
    ''' <param name="TriggersSQLInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Insert(ByVal TriggersSQLInfo As CLS_TriggersSQL_Info) As Integer

        Try

            ' Id is not sent, so the insert leaves the key to InsertinBook and the database. Texto
            ' and Numero tell the helper how to render each value.
            Dim Coll_FieldValues As New List(Of CLS_FieldValues)

            ' A Nothing argument makes the member accesses below throw, and that error is rethrown
            ' with the prefix.
            With TriggersSQLInfo

                Coll_FieldValues.Add(New CLS_FieldValues("Name", .Name, ModEnums.FieldType.Texto))
                Coll_FieldValues.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                Coll_FieldValues.Add(New CLS_FieldValues("Code", .Code, ModEnums.FieldType.Texto))
                Coll_FieldValues.Add(New CLS_FieldValues("TriggerScript", .TriggerScript, ModEnums.FieldType.Texto))
                Coll_FieldValues.Add(New CLS_FieldValues("BookNameTrigger", .BookNameTrigger, ModEnums.FieldType.Texto))
                Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerInserted", .IsTriggerInserted, ModEnums.FieldType.Numero))
                Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerUpdated", .IsTriggerUpdated, ModEnums.FieldType.Numero))
                Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerDeleted", .IsTriggerDeleted, ModEnums.FieldType.Numero))

            End With

            ' The Nothing argument and the returned Integer are passed straight through from
            ' InsertinBook.
            Return InsertinBook(BookName, Coll_FieldValues, Nothing)

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)

        End Try

    End Function


    ''' <summary>
    ''' Permite actualizar un objeto TriggersSQLInfo en base de datos
    ''' </summary>
    ''' <param name="TriggersSQLInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Update(ByVal TriggersSQLInfo As CLS_TriggersSQL_Info) As Integer

        Try

            ' When TriggersSQLInfo is Nothing, execution falls past End Try and the function
            ' returns the Integer default, 0, without touching the database.
            If TriggersSQLInfo IsNot Nothing Then

                Dim Coll_FieldValues As New List(Of CLS_FieldValues)

                With TriggersSQLInfo

                    Coll_FieldValues.Add(New CLS_FieldValues("Name", .Name, ModEnums.FieldType.Texto))
                    Coll_FieldValues.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                    Coll_FieldValues.Add(New CLS_FieldValues("Code", .Code, ModEnums.FieldType.Texto))
                    Coll_FieldValues.Add(New CLS_FieldValues("TriggerScript", .TriggerScript, ModEnums.FieldType.Texto))
                    Coll_FieldValues.Add(New CLS_FieldValues("BookNameTrigger", .BookNameTrigger, ModEnums.FieldType.Texto))
                    Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerInserted", .IsTriggerInserted, ModEnums.FieldType.Numero))
                    Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerUpdated", .IsTriggerUpdated, ModEnums.FieldType.Numero))
                    Coll_FieldValues.Add(New CLS_FieldValues("IsTriggerDeleted", .IsTriggerDeleted, ModEnums.FieldType.Numero))

                End With

                ' The same eight fields as Insert are sent, and TriggersSQLInfo.Id identifies the
                ' row to update.
                Return UpdateinBook(BookName, Coll_FieldValues, Nothing, TriggersSQLInfo.Id)

            End If

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

    End Function

    ''' <summary>
    ''' Permite eliminar un Objeto TriggersSQLInfo de la base de datos por Id
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Delete(ByVal Id As Integer) As Integer

        Try

            Dim HeaderTableName As String = GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(HeaderTableName) Then

                ' The statement batch returns @@ROWCOUNT of the DELETE, so the result is 1 when
                ' the Id existed and 0 when it did not. A non-positive Id simply matches nothing.
                Return SqlHelper.ExecuteScalar(String.Format("Delete from {0} where Id ={1}; SELECT @@ROWCOUNT", HeaderTableName, Id), CONFIG.CONN_STRING_BOOK)

            Else

                ' Unlike the Get methods, this message is formatted with the book name rather than
                ' the resolved table name.
                Throw New Exception(String.Format(MSG_TABLA_NO_EXISTE, BookName))

            End If

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

    End Function

    ''' <summary>
    ''' Permite actualizar el TriggerScript de tTriggersSQL para recalcularlo.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSQLBDD_Trigger(ByVal TriggersSQLInfo As CLS_TriggersSQL_Info) As Boolean
        'Actualizar el TriggerScript del Trigger en la BDD

        Try

            ' The trigger is attached to the table of the book named in BookNameTrigger, not to
            ' this book's own table.
            Dim TableHeaderName = GetHeaderTableName(TriggersSQLInfo.BookNameTrigger)
            Dim cadenaOperador = String.Empty

            'Query para saber si existe o no el Trigger.
            Dim QueryTrigger = SqlHelper.ExecuteDatatable("SELECT OBJECT_NAME(OBJECT_ID) AS NAME, OBJECT_NAME(parent_id) AS id_objeto FROM sys.triggers where SUBSTRING(OBJECT_NAME(OBJECT_ID),1,4)='Cnx_'", CONFIG.CONN_STRING_BOOK).Select("Name='" & TriggersSQLInfo.Name & "' and ISNULL(id_objeto,'')='" & TableHeaderName & "'")
            ' The Select filter keeps only the trigger with this Name whose parent table is the
            ' resolved table. ISNULL maps a null parent to an empty string. DataTable.Select
            ' compares strings case-insensitively by default. A match means the trigger already
            ' exists, so it is altered; otherwise it is created.
            If QueryTrigger IsNot Nothing AndAlso QueryTrigger.Length > 0 Then
                ' The name is trimmed and uppercased, and any ] is doubled so it stays inside the
                ' bracket quoting. For example, a]b becomes [A]]B].
                cadenaOperador = String.Format("ALTER TRIGGER [dbo].[{0}]", TriggersSQLInfo.Name.Trim.ToUpper.Replace("]", "]]"))
            Else
                cadenaOperador = String.Format("CREATE TRIGGER [dbo].[{0}]", TriggersSQLInfo.Name.Trim.ToUpper.Replace("]", "]]"))

            End If

            Dim Query = New StringBuilder()
            Query.AppendLine()
            ' This header is an SQL comment, so CREATE or ALTER TRIGGER remains the first
            ' statement of the batch, as T-SQL requires.
            Query.AppendLine($"--HORA EJECUCION: {Now}")
            Query.AppendLine(cadenaOperador)
            Query.AppendLine("ON " & TableHeaderName & " AFTER ")

            Dim TipoOperador = String.Empty
            ' Set once an operation has been written, so a comma is placed only between operations
            ' and never before the first one.
            Dim BanderaPrimeraOperacion As Boolean = False

            ' Each flag must equal exactly 1 to be included. For example, Inserted=1, Updated=0
            ' and Deleted=1 give "INSERT,DELETE".
            If TriggersSQLInfo.IsTriggerInserted = 1 Then
                TipoOperador = TipoOperador & "INSERT"
                BanderaPrimeraOperacion = True
            End If

            If TriggersSQLInfo.IsTriggerUpdated = 1 Then

                If BanderaPrimeraOperacion = True Then
                    TipoOperador = TipoOperador & ","
                End If

                TipoOperador = TipoOperador & "UPDATE"
                BanderaPrimeraOperacion = True
            End If

            If TriggersSQLInfo.IsTriggerDeleted = 1 Then

                If BanderaPrimeraOperacion = True Then
                    TipoOperador = TipoOperador & ","
                End If

                TipoOperador = TipoOperador & "DELETE"
                BanderaPrimeraOperacion = True
            End If

            Query.AppendLine("    " & TipoOperador)
            Query.AppendLine("AS")
            Query.AppendLine("BEGIN")
            ' The stored script goes between BEGIN and END as it is. The following AppendLine ends
            ' its last line so END sits on a line of its own.
            Query.Append(TriggersSQLInfo.TriggerScript)
            Query.AppendLine()
            Query.AppendLine("END")

            Using Db = New SqlClient.SqlConnection(CONFIG.CONN_STRING_BOOK)

                Db.Open()

                ' The script runs inside a transaction on a connection opened only for this call.
                Dim tran As SqlTransaction = Db.BeginTransaction(IsolationLevel.ReadCommitted)

                Dim Value As Integer = 0

                Try

                    Using cmd As SqlCommand = New SqlCommand(Query.ToString, Db, tran)

                        Value = cmd.ExecuteNonQuery()

                        ' ExecuteNonQuery returns -1 for DDL such as CREATE TRIGGER, so Value is
                        ' set to 1 once the command returns. If the command throws, Value keeps
                        ' its starting 0.
                        Value = 1

                    End Using

                Finally

                    ' Value is either 0 or 1 at this point, and both pass this check.
                    If Value >= 0 Then
                        tran.Commit()
                    Else
                        tran.Rollback()
                    End If

                    If Not Db Is Nothing Then
                        ' The Using block would also close the connection on Dispose, so this
                        ' explicit close is redundant but harmless.
                        Db.Close()
                    End If

                End Try

                ' Reached only when the command did not throw. Any exception passes through the
                ' Finally block first and is then rethrown by the outer catch with the prefix.
                Return Value >= 0

            End Using

        Catch ex As Exception

            Dim Message = String.Format("Entity Objects: {0}", ex.Message)

            Console.WriteLine(Message)

            Throw New Exception(Message)

        End Try

    End Function

    ''' <summary>
    ''' Permite INSERTAR el TriggerScript de tTriggersSQL para recalcularlo.
    ''' </summary>
    ''' <returns>
    ''' Retorna 1 si es correcto.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateFieldTriggerScript() As Integer

        Try
            ' Only rows whose Name contains the text Delete are touched. Their TriggerScript is
            ' set from dbo.GetStringToTableDef(Name), and all three operation flags are set to 1,
            ' so a later UpdateSQLBDD_Trigger call builds an AFTER INSERT,UPDATE,DELETE trigger
            ' for them. The value returned is the number of rows updated.
            Return SqlHelper.ExecuteScalar("UPDATE [dbo].[tTriggersSQL] SET [TriggerScript] = dbo.GetStringToTableDef(Name), [IsTriggerDeleted] = 1, [IsTriggerInserted] = 1, [IsTriggerUpdated] = 1 WHERE CHARINDEX('Delete',[Name])>0; SELECT @@ROWCOUNT", CONFIG.CONN_STRING_BOOK)

        Catch ex As Exception
            ' Any failure is reported as 0, which looks the same as an update that matched no
            ' rows.
            Return 0
        End Try

    End Function

#End Region

#Region "Search"


#End Region


End Class
End Namespace
