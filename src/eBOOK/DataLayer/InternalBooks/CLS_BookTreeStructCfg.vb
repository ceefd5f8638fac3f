Imports System.Collections.Generic
Imports System.Text

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Linq

Namespace eBOOK.DataLayer.InternalBooks


    ''' <summary>
    ''' Reads and writes the tree-structure configuration records of one book, whose physical table
    ''' name is resolved at run time from the BookName key through CLS_MAESTRA.GetHeaderTableName. A
    ''' record is loaded by Id or found by example, and each row becomes a CLS_BookTreeStructCfgInfo
    ''' through the DataRow overload of GetEntityObject. That overload also loads the record's field
    ''' configuration through CLS_BookTreeStructFields.FindBy. Insert and Update pack the entity
    ''' into a CLS_FieldValues list for the shared book routines. The supporting methods build
    ''' ad-hoc SQL for tree views, parent and order changes, and simple reports. Every call relies
    ''' on ConnectionString being filled in before it runs.
    ''' </summary>
    Public Class CLS_BookTreeStructCfg


        ''' <summary>
        ''' Target database for every query except UpdateTreeHierarchy. The constructor may leave it
        ''' Nothing, so callers then have to assign it before the first call.
        ''' </summary>
        Public Property ConnectionString() As String

        ''' <summary>
        ''' Logical book key, not a table name. It is resolved to the physical header table by
        ''' CLS_MAESTRA and passed as-is to Functions.InsertinBook and UpdateinBook.
        ''' </summary>
        Public Const BookName As String = "TreeStructCfg_Sist"

        Sub New()
            ' The system connection string is copied only when the global configuration exists and
            ' holds a non-empty value. Otherwise ConnectionString stays Nothing rather than
            ' failing here.
            If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub
#Region "-------------------Traer Objeto-------------------------"

        ''' <summary>
        ''' Returns Nothing, without throwing, when the book has no table name or no row matches Id.
        ''' Only the first row is mapped, so duplicate Ids would be silently reduced to one.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Long) As CLS_BookTreeStructCfgInfo
            Dim Table As DataTable
            Dim Result As CLS_BookTreeStructCfgInfo = Nothing
            Dim TableName As String
            Try
                TableName = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    ' The query selects by the configuration Id column. It goes through
                    ' SQLDisconectedSchema rather than SqlHelper, which the other methods use.
                    Table = SQLDisconectedSchema.ExecuteDatatable(String.Format(SQLTextVar.SQLSELECT_WHERE, TableName, BookTreeStructCfgEntity.BookTreeStructCfgId, Id), ConnectionString)
                    If Not Table Is Nothing AndAlso Table.Rows.Count > 0 Then
                        Result = GetEntityObject(Table.Rows(0))
                    End If
                End If
            Catch ex As Exception
                ' The message is written to the console and the same exception is rethrown, so
                ' callers still see the original type.
                Console.WriteLine(String.Format("Error al traer configuraciòn del Libro : {0}.", ex.Message))
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Maps one result row to an entity and then loads its field configuration as a second
        ''' query. A Nothing row throws instead of returning an empty entity, and FindBy and the Id
        ''' overload both depend on this mapping.
        ''' </summary>
        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_BookTreeStructCfgInfo
            Dim TreeCfgInfo As CLS_BookTreeStructCfgInfo
            Dim FieldCfgInfo As CLS_BookTreeStructFieldInfo
            Try
                TreeCfgInfo = New CLS_BookTreeStructCfgInfo()
                If Not Row Is Nothing Then
                    With TreeCfgInfo
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.BookTreeStructCfgId)) Then
                            .Id = Row(BookTreeStructCfgEntity.BookTreeStructCfgId)
                        End If
                        ' Each Allow flag is only ever switched off, and only when the column
                        ' holds 0. A null or any non-zero value leaves the property at whatever a
                        ' new CLS_BookTreeStructCfgInfo starts with. Example: AllowEdit = 1 or
                        ' DBNull keeps the default, and AllowEdit = 0 sets False.
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowAddNew)) AndAlso Row(BookTreeStructCfgEntity.AllowAddNew) = 0 Then
                            .AllowAddNew = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowEdit)) AndAlso Row(BookTreeStructCfgEntity.AllowEdit) = 0 Then
                            .AllowEdit = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowExportExcel)) AndAlso Row(BookTreeStructCfgEntity.AllowExportExcel) = 0 Then
                            .AllowExportExcel = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowMoveTree)) AndAlso Row(BookTreeStructCfgEntity.AllowMoveTree) = 0 Then
                            .AllowMoveTree = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowPrintPreview)) AndAlso Row(BookTreeStructCfgEntity.AllowPrintPreview) = 0 Then
                            .AllowPrintPreview = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AllowDelete)) AndAlso Row(BookTreeStructCfgEntity.AllowDelete) = 0 Then
                            .AllowDelete = False
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.BookId)) Then
                            .BookId = Row(BookTreeStructCfgEntity.BookId)
                        End If
                        ' These three text columns are read without a null check. A DBNull becomes
                        ' an empty string through ToString, and surrounding spaces are trimmed,
                        ' for example " ACC " becomes "ACC".
                        .Code = Row(BookTreeStructCfgEntity.Code).ToString().Trim()
                        .Title = Row(BookTreeStructCfgEntity.Title).ToString().Trim()
                        .ParentFieldName = Row(BookTreeStructCfgEntity.ParentFieldName).ToString().Trim()
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.BookCategoryId)) Then
                            .BookCategoryId = Row(BookTreeStructCfgEntity.BookCategoryId)
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.IsAccountingCatalog)) Then
                            .IsAccountingCatalog = Row(BookTreeStructCfgEntity.IsAccountingCatalog)
                        End If
                        If Not IsDBNull(Row(BookTreeStructCfgEntity.AccountCaracterNumber)) Then
                            .AccountCaracterNumber = Row(BookTreeStructCfgEntity.AccountCaracterNumber)
                        End If

                        ' A probe entity whose only set key is the tree configuration Id, used as
                        ' a find-by-example filter for the field configuration.
                        FieldCfgInfo = New CLS_BookTreeStructFieldInfo()

                        ' This must run after .Id has been read from the row. Otherwise the probe
                        ' would carry the default Id and fetch the wrong field list or none.
                        FieldCfgInfo.TreeCfgId = .Id

                        ' FieldCfg is whatever CLS_BookTreeStructFields.FindBy returns for this
                        ' Id, so it may be Nothing when no field rows exist.
                        .FieldCfg = CLS_BookTreeStructFields.FindBy(FieldCfgInfo)

                    End With
                Else
                    Throw New Exception("No hay resultados para la llave solicitada.")
                End If
                Return TreeCfgInfo
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al traer configuraciòn del Libro : {0}.", ex.Message))
                Throw ex
            End Try
        End Function
#End Region

#Region "-------------------Insertar-------------------------"

        ''' <summary>
        ''' Builds one name/value/type triple per column and lets the shared book routine write the
        ''' row. The Id is not sent, and the routine's integer result is returned unchanged. Any
        ''' failure is logged and rethrown.
        ''' </summary>
        Public Function Insert(ByVal TreeCfgInfo As CLS_BookTreeStructCfgInfo) As Integer
            Dim result As Integer
            Dim FieldValues As List(Of CLS_FieldValues)
            Try
                FieldValues = New List(Of CLS_FieldValues)()
                With TreeCfgInfo
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.BookId, .BookId, FieldType.Numero))
                    ' Code is tagged FieldType.Clave, unlike Title and ParentFieldName, so the
                    ' shared routine can treat it differently from plain text.
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.Code, .Code, FieldType.Clave))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.Title, .Title, FieldType.Texto))
                    ' Booleans are stored as 1/0 numbers. GetEntityObject reads them back by
                    ' testing for 0, so True becomes 1 here and any non-zero value reads back as
                    ' the default.
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowAddNew, IIf(.AllowAddNew, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowEdit, IIf(.AllowEdit, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowExportExcel, IIf(.AllowExportExcel, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowMoveTree, IIf(.AllowMoveTree, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowPrintPreview, IIf(.AllowPrintPreview, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowDelete, IIf(.AllowDelete, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.ParentFieldName, .ParentFieldName, FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.BookCategoryId, .BookCategoryId, FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.IsAccountingCatalog, IIf(.IsAccountingCatalog, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AccountCaracterNumber, .AccountCaracterNumber, FieldType.Numero))
                End With

                result = Functions.InsertinBook(BookName, FieldValues, Nothing, ConnectionString)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al insertar configuraciòn de libro : {0}.", ex.Message))
                Throw ex
            End Try
            Return result
        End Function

#End Region

#Region "-------------------Actualizar-------------------------"

        ''' <summary>
        ''' Same column list as Insert plus the Id, which is also passed separately as the record
        ''' key. Unlike Insert, a failure is swallowed after logging and reported as -1, so callers
        ''' must test the return value.
        ''' </summary>
        Public Function Update(ByVal TreeCfgInfo As CLS_BookTreeStructCfgInfo) As Long
            Dim result As Long
            Dim FieldValues As List(Of CLS_FieldValues)
            Try
                FieldValues = New List(Of CLS_FieldValues)()
                With TreeCfgInfo
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.BookTreeStructCfgId, .Id, FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.BookId, .BookId, FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.Code, .Code, FieldType.Clave))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.Title, .Title, FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowAddNew, IIf(.AllowAddNew, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowEdit, IIf(.AllowEdit, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowExportExcel, IIf(.AllowExportExcel, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowMoveTree, IIf(.AllowMoveTree, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowPrintPreview, IIf(.AllowPrintPreview, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AllowDelete, IIf(.AllowDelete, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.ParentFieldName, .ParentFieldName, FieldType.Texto))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.BookCategoryId, .BookCategoryId, FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.IsAccountingCatalog, IIf(.IsAccountingCatalog, 1, 0), FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues(BookTreeStructCfgEntity.AccountCaracterNumber, .AccountCaracterNumber, FieldType.Numero))
                End With

                ' TreeCfgInfo.Id selects the row to update. The result is whatever UpdateinBook
                ' returns on success.
                result = Functions.UpdateinBook(BookName, FieldValues, Nothing, TreeCfgInfo.Id, ConnectionString)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al actualizar configuraciòn de libro : {0}.", ex.Message))
                ' -1 signals any exception here, including failures in building the value list.
                result = -1
            End Try
            Return result
        End Function

#End Region

#Region "-------------------Borrar-------------------------"

        ''' <summary>
        ''' Deletes by Id with a single statement and returns True once it executes, whether or not
        ''' a row existed. The method has no Try block, so database errors reach the caller
        ''' unwrapped.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Boolean
            Dim TableName As String
            TableName = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(TableName) Then
                SqlHelper.ExecuteNonQuery(String.Format(SQLTextVar.SQLDELETE_BYID, TableName, Id), ConnectionString)
                Return True
            Else
                Throw New Exception(String.Format("No hay una tabla definida para el libro : {0}, revise el diccionario de datos.", BookName))
            End If
        End Function

#End Region

#Region "-------------------Buscar-------------------------"

        ''' <summary>
        ''' Query by example: every property that differs from a freshly built blank entity becomes
        ''' one condition, and properties left at their defaults impose no filter. Returns a list of
        ''' mapped entities, or Nothing when nothing matches. A Nothing argument or a missing table
        ''' name throws.
        ''' </summary>
        Public Function FindBy(ByVal TreeCfgInfo As CLS_BookTreeStructCfgInfo) As List(Of CLS_BookTreeStructCfgInfo)
            Dim TableName As String
            Dim sb As StringBuilder
            Dim BlankEntity As CLS_BookTreeStructCfgInfo
            Dim TreeCfgTable As DataTable
            Dim FinalList As List(Of CLS_BookTreeStructCfgInfo)
            Try

                If Not TreeCfgInfo Is Nothing Then
                    'OBTIENE EL NOMBRE DE LA TABLA EN OP
                    '-------------------------------------
                    Dim objmaster As New CLS_MAESTRA()
                    ' The table name is resolved with this instance's own CLS_MAESTRA, which is
                    ' not given this class's ConnectionString.
                    TableName = objmaster.GetHeaderTableName(BookName)
                    If Not String.IsNullOrEmpty(TableName) Then
                        ' The blank entity supplies the "not set" value for each property, so the
                        ' filter stays correct if the entity's defaults ever change.
                        BlankEntity = New CLS_BookTreeStructCfgInfo()
                        sb = New StringBuilder()

                        With TreeCfgInfo

                            If .BookId <> BlankEntity.BookId Then
                                ' Each condition is preceded by SQL_AND only when something is
                                ' already in the builder. Example: BookId = 5 and Title =
                                ' "Cuentas" yield the BookId condition, then SQL_AND, then the
                                ' Title LIKE condition.
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE, BookTreeStructCfgEntity.BookId, .BookId))
                            End If

                            If Not .Id = BlankEntity.Id Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE, BookTreeStructCfgEntity.BookTreeStructCfgId, .Id))
                            End If

                            ' Text criteria compare case-insensitively against the blank value.
                            ' They are passed through Funciones.sqlEscape before being placed in a
                            ' LIKE pattern, while numeric criteria are formatted directly.
                            If Not .Title.Trim().ToUpper() = BlankEntity.Title.Trim().ToUpper() Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE_LIKE, BookTreeStructCfgEntity.Title, Funciones.sqlEscape(.Title)))
                            End If

                            If Not String.Compare(.Code, BlankEntity.Code, True) = 0 Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE_LIKE, BookTreeStructCfgEntity.Code, Funciones.sqlEscape(.Code)))
                            End If

                            If Not String.Compare(.ParentFieldName, BlankEntity.ParentFieldName, True) = 0 Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE_LIKE, BookTreeStructCfgEntity.ParentFieldName, Funciones.sqlEscape(.ParentFieldName)))
                            End If

                            If Not .BookCategoryId = BlankEntity.BookCategoryId Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE, BookTreeStructCfgEntity.BookCategoryId, .BookCategoryId))
                            End If

                            If Not .AccountCaracterNumber = BlankEntity.AccountCaracterNumber Then
                                If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                                sb.Append(String.Format(SQLTextVar.SQLWHERE, BookTreeStructCfgEntity.AccountCaracterNumber, .AccountCaracterNumber))
                            End If
                        End With


                        ' The order clause is always appended, so even an entity with nothing set
                        ' returns every row sorted by Id.
                        If sb.ToString().Trim() <> String.Empty Then sb.Append(SQLTextVar.SQL_AND)
                        sb.Append(String.Format(SQLTextVar.SQLORDER, BookTreeStructCfgEntity.BookTreeStructCfgId))
                        TreeCfgTable = SqlHelper.ExecuteDatatable(String.Format(SQLTextVar.SQLSELECT, TableName, sb.ToString()), ConnectionString)
                        If Not TreeCfgTable Is Nothing AndAlso TreeCfgTable.Rows.Count > 0 Then
                            FinalList = New List(Of CLS_BookTreeStructCfgInfo)
                            For Each row As DataRow In TreeCfgTable.Rows
                                ' Each row goes through GetEntityObject, so every result costs one
                                ' more query for its field configuration.
                                FinalList.Add(GetEntityObject(row))
                            Next
                            Return FinalList
                        End If
                    Else
                        Throw New Exception(String.Format("No hay una tabla definida para el libro : {0}, revise el diccionario de datos.", BookName))
                    End If
                Else
                    Throw New Exception("No se ha definido un criterio de búsqueda.")
                End If
            Catch ex As Exception
                ' Any failure, including the criteria and table checks above, is rethrown as a new
                ' plain Exception that carries only the prefixed message text.
                Dim msg As String
                msg = String.Format("Error al buscar configuraciòn : {0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return Nothing
        End Function

#End Region
#Region "---------------------Metodos de apoyo ---------------------"

        ''' <summary>
        ''' Builds a flat list for a tree control from another book, located by BookId. It selects
        ''' the Id and parent column plus one aliased column per configured field. Returns Nothing
        ''' when that book has no table name, and throws when FieldCfg is Nothing or empty.
        ''' </summary>
        Public Function GetSimpleTreeView(ByVal BookId As Integer, ByVal ParentFieldName As String, ByVal FieldCfg As List(Of CLS_BookTreeStructFieldInfo)) As DataTable
            Dim FieldListSelect As StringBuilder
            Dim result As DataTable
            Try
                result = Nothing
                If Not FieldCfg Is Nothing AndAlso FieldCfg.Count > 0 Then
                    FieldListSelect = New StringBuilder()

                    For Each field As CLS_BookTreeStructFieldInfo In FieldCfg
                        ' Each field adds ", name AS 'description'". Example: fields Code/Código
                        ' and Name/Nombre give ", Code AS 'Código', Name AS 'Nombre'". The leading
                        ' comma joins the list onto the key columns selected before it.
                        FieldListSelect.Append(String.Format(", {0} AS '{1}'", field.FieldName, field.FieldDescription))
                    Next

                    Dim objmaster As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                    ' This uses the numeric overload of GetHeaderTableName, because the tree
                    ' belongs to the book passed in rather than to this configuration book.
                    Dim TableName As String = objmaster.GetHeaderTableName(BookId)

                    If Not String.IsNullOrEmpty(TableName) Then
                        Dim SQLTREE As New StringBuilder()

                        SQLTREE.Append(String.Format(SQLTextVar.SELECT & " {0} ", BookTreeStructCfgEntity.BookTreeStructCfgId, ParentFieldName))
                        SQLTREE.Append(FieldListSelect.ToString())
                        SQLTREE.Append(String.Format(SQLTextVar.FROM & " {0}", TableName))
                        SQLTREE.Append(SQLTextVar.ORDER_BY)
                        ' Rows are sorted by the first configured field, so the order of FieldCfg
                        ' decides both the column order and the sort key.
                        SQLTREE.Append(String.Format("{0}", FieldCfg(0).FieldName))

                        result = SqlHelper.ExecuteDatatable(SQLTREE.ToString(), ConnectionString)
                    End If
                Else
                    Throw New Exception("La configuraciòn de campos no posee informaciòn.")
                End If
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("Error al cargar vista de arbol simple : {0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Writes new parent and order values for a set of tree nodes as one batch of SQL text sent
        ''' in a single call. A Nothing array throws, and an empty array returns True without
        ''' touching the database.
        ''' </summary>
        Public Function UpdateTreeHierarchy(ByVal BookId As Integer, ByVal ParentFieldName As String, ByVal Rows As DataRow()) As Boolean
            Dim UpdateREGISTER As StringBuilder
            Dim TableName As String
            Try
                If Not Rows Is Nothing Then
                    If Rows.Length > 0 Then
                        UpdateREGISTER = New StringBuilder()

                        Dim objmaster As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                        ' The table name is not checked for emptiness here, unlike the other
                        ' methods in this class.
                        TableName = objmaster.GetHeaderTableName(BookId)

                        For Each row As DataRow In Rows
                            ' Each row must expose RegisterId and InternalOrder columns. Per row,
                            ' the UPDATEPARENT template gets the table, parent column and register
                            ' id, and CHANGEORDER adds the order value, so statements accumulate
                            ' in array order.
                            UpdateREGISTER.Append(String.Format(SQLTREENodeInfoNMinetra.UPDATEPARENT, TableName, ParentFieldName, row(BookTreeStructCfgEntity.RegisterId)))
                            UpdateREGISTER.Append(String.Format(SQLTREENodeInfoNMinetra.CHANGEORDER, row(TreeStructCFGFieldEntity.InternalOrder)))
                        Next
                        ' The batch runs on the global system connection string, not on this
                        ' instance's ConnectionString property.
                        SqlHelper.ExecuteNonQuery(UpdateREGISTER.ToString(), [GLOBAL].CONFIG.SystemConnectionString)
                    End If
                    Return True
                Else
                    Throw New Exception("Se requiere la lista de filas. Debe ser diferente de nulo con información.")
                End If
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("Error al actualizar la jerarquia del arbol : {0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Returns every column of this configuration book's table ordered by Id, for a plain
        ''' report. A missing table name throws, and errors are rewrapped with a message prefix.
        ''' </summary>
        Public Function GetSimpleReport() As DataTable
            Dim tableName As String
            Dim SQL As StringBuilder
            Dim result As DataTable
            Try
                Dim objmaster As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                tableName = objmaster.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(tableName) Then
                    SQL = New StringBuilder()

                    SQL.AppendLine(SQLTextVar.SELECTALL)
                    SQL.AppendLine(String.Format(SQLTextVar.FROM & " {0}", tableName))
                    ' ORDER_BY is concatenated directly with the column name, so any separating
                    ' space has to come from the constant itself.
                    SQL.AppendLine(SQLTextVar.ORDER_BY & BookTreeStructCfgEntity.BookTreeStructCfgId)
                    result = SqlHelper.ExecuteDatatable(SQL.ToString(), ConnectionString)
                Else
                    Throw New Exception(String.Format("No hay una tabla definida para el libro : {0}, revise el diccionario de datos.", BookName))
                End If
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("Error al cargar reporte simple de configuraciones de los arbold des estructuras : {0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Obtener la tala simple para la ayudad imprimible
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Dim tableName As String
            Dim SQL As StringBuilder
            Dim result As DataTable
            Try
                Dim objmaster As New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                tableName = objmaster.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(tableName) Then
                    SQL = New StringBuilder()

                    ' Only the Id and Title columns are selected, joined by SQL_COMMA, which keeps
                    ' the printable help table to two columns.
                    SQL.AppendLine(String.Format(SQLTextVar.SELECT & "{0}" & SQLTextVar.SQL_COMMA & "{1}", BookTreeStructCfgEntity.BookTreeStructCfgId, BookTreeStructCfgEntity.Title))
                    SQL.AppendLine(String.Format(SQLTextVar.FROM & " {0}", tableName))
                    SQL.AppendLine(SQLTextVar.ORDER_BY & BookTreeStructCfgEntity.BookTreeStructCfgId)
                    result = SqlHelper.ExecuteDatatable(SQL.ToString(), ConnectionString)
                Else
                    ' Same missing-table guard as GetSimpleReport. The catch below also reuses
                    ' that method's message, so the log text does not tell the two apart.
                    Throw New Exception(String.Format("No hay una tabla definida para el libro : {0}, revise el diccionario de datos.", BookName))
                End If
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("Error al cargar reporte simple de configuraciones de los arbold des estructuras : {0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return result
        End Function

#End Region


    End Class



End Namespace
