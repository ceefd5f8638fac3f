' Reads and writes integrator configuration records stored in the book named by BookName. Every
' query first asks CLS_MAESTRA, using this object's ConnectionString, for that book's physical
' header table, and fails when none comes back. The table name is then bracketed into SQL text
' that SqlHelper runs. The lookups by Id or by Clave fetch a DataTable and pass its first row to
' the DataRow overload, the single place that maps columns to CLS_IntegradorConfigInfo properties.
' Insert and Update build the matching CLS_FieldValues lists for InsertinBook and UpdateinBook.
' Every method except GetId logs a failure to the console and rethrows a new Exception carrying
' only a prefixed message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Namespace eBOOK.DataLayer.InternalBooks
''' <summary>
''' Holds no state besides ConnectionString, so one instance can serve several calls once that is
''' set.
''' </summary>
Public Class CLS_IntegradorConfigDAL
      ''' <summary>
      ''' Name under which CLS_MAESTRA resolves the header table, and the book name handed to
      ''' InsertinBook and UpdateinBook.
      ''' </summary>
      Public Const BookName As String = "iIntegradorConfig"
    ''' <summary>
    ''' Used by every query and passed on to CLS_MAESTRA, InsertinBook and UpdateinBook; the
    ''' constructor may set it, or the caller can assign it afterwards.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Leaves ConnectionString as Nothing when the global configuration is missing or its system
    ''' connection string is empty, so a caller must then assign it before any query.
    ''' </summary>
    Sub New()
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then _
                Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub
    ''' <summary>
    ''' Looks up one record by numeric Id and returns Nothing when no row matches; if several rows
    ''' match, only the first is used. The Id can be formatted straight into the SQL because it is
    ''' an Integer.
    ''' </summary>
    Function GetEntityObject(ByVal Id As Integer) As CLS_IntegradorConfigInfo
        Dim ob As CLS_IntegradorConfigInfo = Nothing
        Try
            Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(Me.BookName)
            ' An empty table name raises an exception inside the Try, so it reaches the Catch
            ' below and comes out as "Error al obtener objeto No Existe la tabla de Cabecera
            ' iIntegradorConfig".
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] Where Id = {1}  ", HeaderTableName, Id), Me.ConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Errors from the DataRow overload are already wrapped there, so they
                        ' carry the prefix twice by the time they leave this method.
                        ob = GetEntityObject(dt.Rows(0))
                    End If
                End If
            Else : Throw New Exception(String.Format("No Existe la tabla de Cabecera {0}", Me.BookName))
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener objeto {0}", ex.Message)
            Console.WriteLine(MsgError)
            ' Only the message of the caught exception goes into the new one; its type and stack
            ' trace are not attached.
            Throw New Exception(MsgError)
        End Try
        Return ob
    End Function
    ''' <summary>
    ''' Same lookup as the Id overload, but it matches the Clave column as text.
    ''' </summary>
    Function GetEntityObject(ByVal Code As String) As CLS_IntegradorConfigInfo
        Dim ob As CLS_IntegradorConfigInfo = Nothing
        Try
            Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' Single quotes in Code are doubled so the value stays one SQL literal: a Code of
                ' A'B becomes 'A''B'.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] Where {1} = '{2}' ", HeaderTableName, NameOf(CLS_IntegradorConfigInfo.Clave), Replace(Code, "'", "''")), Me.ConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ob = GetEntityObject(dt.Rows(0))
                    End If
                End If
            Else : Throw New Exception(String.Format("No Existe la tabla de Cabecera {0}", Me.BookName))
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener objeto {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
        Return ob
    End Function
     ''' <summary>
     ''' Maps one row to a new CLS_IntegradorConfigInfo and rejects a null Row. Every column read
     ''' here must exist in the row's table or the indexer throws, which is why the Id and Clave
     ''' lookups select all columns. A DBNull numeric or flag column leaves the property at the
     ''' value the new object starts with.
     ''' </summary>
     Function GetEntityObject(ByVal Row As DataRow) As CLS_IntegradorConfigInfo
        Dim ob As CLS_IntegradorConfigInfo = Nothing
        Try
            If Row IsNot Nothing Then
                ob = New CLS_IntegradorConfigInfo()
                With ob
                    If Not IsDBNull(Row(NameOf(CLS_IntegradorConfigInfo.Id))) Then
                        .Id = CInt(Row(NameOf(CLS_IntegradorConfigInfo.Id)))
                    End If
                    ' Text columns are not null-checked: a DBNull becomes an empty string through
                    ' ToString, and surrounding spaces are trimmed.
                    .Clave = Row(NameOf(CLS_IntegradorConfigInfo.Clave)).ToString().Trim()
                    .Nombre = Row(NameOf(CLS_IntegradorConfigInfo.Nombre)).ToString().Trim()
                    .Descripcion = Row(NameOf(CLS_IntegradorConfigInfo.Descripcion)).ToString().Trim()
                    If Not IsDBNull(Row("UsarAgenda")) Then
                        ' A stored 1 maps to True and any other non-null value to False, matching
                        ' the 1/0 written by Insert and Update.
                        .UsarAgenda = IIf(Row("UsarAgenda") = 1, True, False)
                    End If
                    ' BOOK_ID and VIEW_ID are read by literal column names because they differ
                    ' from the BookId and ViewId property names.
                    If Not IsDBNull(Row("BOOK_ID")) Then
                        .BookId = CInt(Row("BOOK_ID"))
                    End If
                    If Not IsDBNull(Row("VIEW_ID")) Then
                        .ViewId = CInt(Row("VIEW_ID"))
                    End If
                    If Not IsDBNull(Row("ScheduleId")) Then .ScheduleId = CInt(Row("ScheduleId"))
                    ' ShowEmailButton and AutoSummaryTypeNum go through CBool, unlike UsarAgenda,
                    ' so any nonzero number or a Boolean True reads as True.
                    If Not IsDBNull(Row("ShowEmailButton")) Then .ShowEmailButton = CBool(Row("ShowEmailButton"))
                    If Not IsDBNull(Row("SysAdd")) Then .SysAdd = CInt(Row("SysAdd"))
                    If Not IsDBNull(Row("NoAdd")) Then .NoAdd = CInt(Row("NoAdd"))
                    If Not IsDBNull(Row("SysEdit")) Then .SysEdit = CInt(Row("SysEdit"))
                    If Not IsDBNull(Row("NoEdit")) Then .NoEdit = CInt(Row("NoEdit"))
                    If Not IsDBNull(Row("SysDelete")) Then .SysDelete = CInt(Row("SysDelete"))
                    If Not IsDBNull(Row("NoDelete")) Then .NoDelete = CInt(Row("NoDelete"))
                    If Not IsDBNull(Row("SysTracing")) Then .SysTracing = CInt(Row("SysTracing"))
                    If Not IsDBNull(Row("NoTracing")) Then .NoTracing = CInt(Row("NoTracing"))
                    If Not IsDBNull(Row("SysTools")) Then .SysTools = CInt(Row("SysTools"))
                    If Not IsDBNull(Row("NoTools")) Then .NoTools = CInt(Row("NoTools"))
                    If Not IsDBNull(Row("AutoSummaryTypeNum")) Then _
                .AutoSummaryTypeNum = CBool(Row("AutoSummaryTypeNum"))
                End With
            Else : Throw New Exception("Row No puede ser nulo.")
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener objeto {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
        Return ob
    End Function
    ''' <summary>
    ''' Returns the Id of the record with the given Clave, quoting Code as the Clave overload does.
    ''' No Try wraps this method, so failures reach the caller unwrapped and without the console
    ''' message.
    ''' </summary>
    Function GetId(ByVal Code As String) As Integer
        Dim Id As Integer
        Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(Me.BookName)
        If Not String.IsNullOrEmpty(HeaderTableName) Then
            ' If the scalar result is Nothing, CInt turns it into 0, so a Clave with no record
            ' gives 0 rather than an error.
            Id = CInt(SqlHelper.ExecuteScalar(String.Format("SELECT Id FROM [{0}] Where {1} = '{2}' ", HeaderTableName, NameOf(CLS_IntegradorConfigInfo.Clave), Replace(Code, "'", "''")), Me.ConnectionString))
        Else : Throw New Exception(String.Format("No Existe la tabla de Cabecera {0}", Me.BookName))
        End If
        Return Id
    End Function
    ''' <summary>
    ''' Writes a new record and returns whatever InsertinBook returns. Unlike Update, Id is not in
    ''' the field list. The list must stay in step with the columns read in the DataRow overload of
    ''' GetEntityObject.
    ''' </summary>
    Function Insert(ByVal Additional As CLS_IntegradorConfigInfo) As Integer
        Try
            If Additional IsNot Nothing Then
                With Additional
                    ' Each entry pairs a column name with a value and a FieldType. Texto is used
                    ' for strings, Numero for integers and the 1/0 UsarAgenda value, and SiNo for
                    ' the two Boolean flags. Names come from NameOf, so renaming a property also
                    ' renames the column written, except for BOOK_ID and VIEW_ID.
                    Dim Campos As New List(Of CLS_FieldValues) From {
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Clave), .Clave, FieldType.Texto),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Nombre), .Nombre, FieldType.Texto),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Descripcion), .Descripcion, FieldType.Texto),
                          New CLS_FieldValues("BOOK_ID", .BookId, FieldType.Numero),
                        New CLS_FieldValues("VIEW_ID", .ViewId, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.UsarAgenda), IIf(.UsarAgenda, 1, 0), FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.ScheduleId), .ScheduleId, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.ShowEmailButton), .ShowEmailButton, FieldType.SiNo),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysAdd), .SysAdd, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoAdd), .NoAdd, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysEdit), .SysEdit, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoEdit), .NoEdit, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysDelete), .SysDelete, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoDelete), .NoDelete, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysTracing), .SysTracing, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoTracing), .NoTracing, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysTools), .SysTools, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoTools), .NoTools, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.AutoSummaryTypeNum), .AutoSummaryTypeNum, FieldType.SiNo)
                    }
                    Return InsertinBook(Me.BookName, Campos, Nothing, ConnectionString)
                End With
            Else : Throw New Exception("Additional objeto a insertar no puede ser nulo.")
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al insertar objeto {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the record identified by Additional.Id with every field in the list, Id included,
    ''' and returns what UpdateinBook returns. A null argument is rejected inside the Try, so it
    ''' arrives wrapped in "Error al actualizar objeto".
    ''' </summary>
    Function Update(ByVal Additional As CLS_IntegradorConfigInfo) As Integer
        Try
          If Additional IsNot Nothing Then
                With Additional
                    Dim Campos As New List(Of CLS_FieldValues) From {
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Id), .Id, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Clave), .Clave, FieldType.Texto),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Nombre), .Nombre, FieldType.Texto),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.Descripcion), .Descripcion, FieldType.Texto),
                          New CLS_FieldValues("BOOK_ID", .BookId, FieldType.Numero),
                        New CLS_FieldValues("VIEW_ID", .ViewId, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.UsarAgenda), IIf(.UsarAgenda, 1, 0), FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.ScheduleId), .ScheduleId, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.ShowEmailButton), .ShowEmailButton, FieldType.SiNo),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysAdd), .SysAdd, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoAdd), .NoAdd, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysEdit), .SysEdit, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoEdit), .NoEdit, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysDelete), .SysDelete, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoDelete), .NoDelete, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysTracing), .SysTracing, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoTracing), .NoTracing, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.SysTools), .SysTools, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.NoTools), .NoTools, FieldType.Numero),
                        New CLS_FieldValues(NameOf(CLS_IntegradorConfigInfo.AutoSummaryTypeNum), .AutoSummaryTypeNum, FieldType.SiNo)
                    }
                    Return UpdateinBook(Me.BookName, Campos, Nothing, Additional.Id, ConnectionString)
                End With
            Else : Throw New Exception("Additional objeto a insertar no puede ser nulo.")
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al actualizar objeto {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
    End Function
    ''' <summary>
    ''' Lists Id, Clave, Nombre and Descripcion of all records, ordered by Id. A missing header
    ''' table is reported as "No existe libro" and then wrapped by the Catch.
    ''' </summary>
    Function GetSimpleReport() As DataTable
        Dim dtaRecords As DataTable
        Try
            Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(Me.BookName)
            If String.IsNullOrEmpty(HeaderTableName) Then Throw New Exception(String.Format("No existe libro {0}", Me.BookName))
            ' AppendLine's line breaks act as the whitespace between the clauses of the query.
            Dim SelectCommand As New StringBuilder()
            SelectCommand.AppendLine(String.Format("SELECT M.{0}", NameOf(CLS_IntegradorConfigInfo.Id)))
            SelectCommand.AppendLine(String.Format("    , M.{0},M.{1},M.{2}", NameOf(CLS_IntegradorConfigInfo.Clave), NameOf(CLS_IntegradorConfigInfo.Nombre), NameOf(CLS_IntegradorConfigInfo.Descripcion)))
            SelectCommand.AppendLine(String.Format(" FROM [{0}] M", HeaderTableName))
            SelectCommand.AppendLine(String.Format(" ORDER BY M.{0}", NameOf(CLS_IntegradorConfigInfo.Id)))
            dtaRecords = SqlHelper.ExecuteDatatable(SelectCommand.ToString(), Me.ConnectionString)
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener la lista de objetoS {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
        Return dtaRecords
    End Function
    ''' <summary>
    ''' Unlike the other methods, this resolves the header table of another book, given by its
    ''' numeric id, not the table of BookName.
    ''' </summary>
    Function GetViewTableIntegradorBook(ByVal IntegradorBookId As Integer) As DataTable
        Dim dtaRecords As DataTable = Nothing
        Try
            Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(IntegradorBookId)
            If Not String.IsNullOrEmpty(HeaderTableName) Then

                ' Returns a DataTable with only the VIEW_ID column and at most one row. Without an
                ' ORDER BY, the query does not choose which row that is, and an empty book yields
                ' zero rows.
                dtaRecords = SqlHelper.ExecuteDatatable(String.Format("select top 1 VIEW_ID   from [{0}]", HeaderTableName), Me.ConnectionString)

            Else : Throw New Exception(String.Format("No existe libro {0}", Me.BookName))
            End If
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener la lista de objetoS {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
        Return dtaRecords
    End Function
    ''' <summary>
    ''' Same listing as GetSimpleReport, with BOOK_ID added as a fifth column and still ordered by
    ''' Id.
    ''' </summary>
    Function GetSimpleIntegradorActualizarProyectobyBiblioteca() As DataTable
        Dim dtaRecords As DataTable
        Try
            Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(Me.BookName)
            ' The check throws inside the Try, so the message is prefixed by the Catch below like
            ' any query failure.
            If String.IsNullOrEmpty(HeaderTableName) Then Throw New Exception(String.Format("No existe libro {0}", Me.BookName))

            Dim SelectCommand As New StringBuilder()
            With SelectCommand
                .AppendLine(String.Format("SELECT M.{0}", NameOf(CLS_IntegradorConfigInfo.Id)))
                .AppendLine(String.Format("    , M.{0},M.{1},M.{2},M.{3}", NameOf(CLS_IntegradorConfigInfo.Clave), NameOf(CLS_IntegradorConfigInfo.Nombre), NameOf(CLS_IntegradorConfigInfo.Descripcion), "BOOK_ID"))

                .AppendLine(String.Format(" FROM [{0}] M", HeaderTableName))
                .AppendLine(String.Format(" ORDER BY M.{0}", NameOf(CLS_IntegradorConfigInfo.Id)))
            End With
            dtaRecords = SqlHelper.ExecuteDatatable(SelectCommand.ToString(), Me.ConnectionString)
        Catch ex As Exception
            Dim MsgError As String = String.Format("Error al obtener la lista de objetoS {0}", ex.Message)
            Console.WriteLine(MsgError)
            Throw New Exception(MsgError)
        End Try
        Return dtaRecords
    End Function
End Class
End Namespace
