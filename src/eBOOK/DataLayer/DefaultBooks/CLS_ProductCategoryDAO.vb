' Reads and writes product categories by first resolving the physical table name through
' CLS_MAESTRA.GetHeaderTableName, using either the BookName constant or a caller-supplied book id.
' Reads and deletes build SQL text themselves and run it through SqlHelper. Inserts and updates
' instead pass a list of CLS_FieldValues to Functions.InsertinBook or Functions.UpdateinBook.
' Every fetched row is turned into a CLS_ProductCategoryInfo by the protected
' GetEntityObject(DataRow), which both the lookup by id and FindBy use. ConnectionString is the
' only shared state, and it must hold a value before any method is called.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Provee las herramientas de acceso a datos en el proceso de gestion de catalogos de productos. 
    ''' </summary>
    Public Class CLS_ProductCategoryDAO

        ''' <summary>
        ''' Book key given to GetHeaderTableName, InsertinBook and UpdateinBook by the overloads
        ''' that take no BookId.
        ''' </summary>
        Public Const BookName As String = "eProductCategory"

        ''' <summary>
        ''' The global connection string is copied only when the configuration exists and the string
        ''' is non-empty; otherwise ConnectionString stays Nothing until the caller assigns it.
        ''' </summary>
        Public Sub New()
            If ([GLOBAL].CONFIG IsNot Nothing) AndAlso (Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Used by every query here and handed to each CLS_MAESTRA instance the methods create, so
        ''' changing it redirects all later calls.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Permite obtener la informacion de una categoria de producto.
        ''' </summary>
        ''' <param name="Id">Identificación del registro del cual se desea obtener información.</param>
        ''' <returns>Retorna un objeto que representa los datos de la categoria de producto.</returns>
        Public Overridable Function GetEntityObject(ByVal Id As Integer) As CLS_ProductCategoryInfo
            ' Stays Nothing when the table name cannot be resolved or no row matches, so callers
            ' must check for Nothing.
            Dim result As CLS_ProductCategoryInfo = Nothing

            Try
                Dim Mtra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim VTableName As String = Mtra.GetHeaderTableName(BookName)
                If ((VTableName IsNot Nothing) AndAlso (VTableName.Trim <> String.Empty)) Then
                    ' Id is an Integer, so it is formatted as bare digits, e.g. Id 7 gives "SELECT
                    ' * FROM <table> WHERE <FO.INT_ID column>=7"; if several rows match, only the
                    ' first is mapped.
                    Dim Table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2}", VTableName, FO.INT_ID, Id), Me.ConnectionString)
                    If (Table IsNot Nothing) AndAlso (Table.Rows.Count > 0) Then
                        ' Mapping errors come back from the DataRow overload already wrapped with
                        ' its "Error al obtener el producto:" prefix, and are rethrown from here
                        ' unchanged.
                        result = Me.GetEntityObject(Table.Rows(0))
                    End If
                End If

            Catch ex As Exception
                Console.WriteLine("{0}" & ex.Message)
                Throw ex
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Permite obtener la informacion de un producto.
        ''' </summary>
        ''' <param name="Row">Fila con informacion del Producto</param>
        ''' <returns>Retorna un objeto que representa los datos del Producto.</returns>
        Protected Overridable Function GetEntityObject(ByVal Row As DataRow) As CLS_ProductCategoryInfo

            ' Columns holding DBNull leave the matching property at whatever value a new
            ' CLS_ProductCategoryInfo starts with, except the text columns, which become empty
            ' strings.
            Try
                If (Row IsNot Nothing) Then

                    Dim result As New CLS_ProductCategoryInfo

                    With result
                        ' Id is assigned only when the column is not null.
                        If Not IsDBNull(Row(FO.INT_ID)) Then .Id = CInt(Row(FO.INT_ID))

                        ' DBNull.Value.ToString returns an empty string, so null text columns map
                        ' to "" rather than Nothing; values are trimmed of surrounding spaces.
                        .Code = Row(FI.ProductCategoryCode).ToString.Trim
                        .Description = Row(FI.ProductCategoryDescription).ToString.Trim
                        .Name = Row(FI.ProductCategoryName).ToString.Trim
                        If Not IsDBNull(Row(FI.ProductCategoryParentId)) Then .ParentId = CInt(Row(FI.ProductCategoryParentId))
                        ' IsActive is set to True only when the column equals 1; 0, any other
                        ' value or null leave it at its initial value.
                        If Not IsDBNull(Row(FO.BOOL_ACTIVE)) Then If (Row(FO.BOOL_ACTIVE) = 1) Then .IsActive = True
                    End With
                    Return result
                Else
                    ' A null row is reported through the catch below, so the caller sees this text
                    ' after the prefix.
                    Throw New Exception("La informacion de la categoria del producto es nula.")
                End If

            Catch ex As Exception
                Dim msg As String = "Error al obtener el producto: " & ex.Message
                Console.WriteLine(msg)
                ' Only the message survives the rewrap; callers receive a plain Exception whose
                ' message starts with "Error al obtener el producto:".
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Permite guardar la informacion de una categoria de producto.
        ''' </summary>
        ''' <param name="ProductCategoryInfo">Objeto con la informacion de la categoria de producto a guardar.</param>
        ''' <returns>Retorna el Id del registro que se ha insertado.</returns>
        Public Function Insert(ByVal ProductCategoryInfo As CLS_ProductCategoryInfo) As Integer

            ' No Try block here, so errors from InsertinBook reach the caller without a prefix.
            If (ProductCategoryInfo IsNot Nothing) Then

                ' Id is not part of the field list; the value InsertinBook returns is passed
                ' straight back to the caller.
                Dim Fields As New List(Of CLS_FieldValues)

                With ProductCategoryInfo
                    ' Code is tagged FieldType.Clave, text columns FieldType.Texto, and numbers
                    ' travel as strings tagged FieldType.Numero.
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryCode, .Code, FieldType.Clave))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryDescription, .Description, FieldType.Texto))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryName, .Name, FieldType.Texto))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryParentId, CStr(.ParentId), FieldType.Numero))
                    ' IIf returns a boxed 1 or 0, so True is stored as "1" and False as "0", the
                    ' same encoding GetEntityObject reads back.
                    Fields.Add(New CLS_FieldValues(FO.BOOL_ACTIVE, CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                End With

                Return Functions.InsertinBook(BookName, Fields, Nothing, ConnectionString)
            Else
                Throw New Exception("El producto no es valido.")
            End If

        End Function

        ''' <summary>
        ''' Permite actualizar la informacion de un producto.
        ''' </summary>
        ''' <param name="ProductCategoryInfo">Objeto con la informacion de la categoria de producto a actualizar.</param>
        ''' <returns>Retorna el Id del registro a actualizar.</returns>
        Public Function Update(ByVal ProductCategoryInfo As CLS_ProductCategoryInfo) As Integer

            ' Every failure, including the null-argument exception, is rewrapped below with the
            ' "Error al actualizar el producto:" prefix.
            Try
                If (ProductCategoryInfo IsNot Nothing) Then

                    Dim Fields As New List(Of CLS_FieldValues)

                    With ProductCategoryInfo
                        ' Unlike Insert, the field list starts with the Id; the same Id is also
                        ' passed separately to UpdateinBook to choose the record.
                        Fields.Add(New CLS_FieldValues(FO.INT_ID, CStr(.Id), FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryCode, .Code, FieldType.Clave))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryDescription, .Description, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryName, .Name, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryParentId, CStr(.ParentId), FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(FO.BOOL_ACTIVE, CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                    End With

                    Return Functions.UpdateinBook(BookName, Fields, Nothing, ProductCategoryInfo.Id, ConnectionString)
                Else
                    Throw New Exception("El producto no es valido.")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar el producto: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function
        ''' <summary>
        ''' Deletes the category identified by CategoryId in the data base.
        ''' </summary>
        ''' <param name="BookId">Specifies the book identifier.</param>
        ''' <param name="CategoryId">Specifies the category identifier which must be deleted in the database.</param>
        ''' <returns>Returns the number of deleted rows (0=not exist, 1=deleted row).</returns>
        Public Function Delete(ByVal BookId As Integer, ByVal CategoryId As Integer) As Integer
            ' The table is resolved from the BookId argument, not from BookName, so this deletes
            ' from whichever book's table that id names.
            Try
                Dim Mtra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim VTableName As String = Mtra.GetHeaderTableName(BookId)
                ' When no table name is found, the code leaves the If without a Return and the
                ' function yields the Integer default 0, the same result as a missing row.
                If ((VTableName IsNot Nothing) AndAlso (VTableName.Trim <> String.Empty)) Then

                    ' The id column constant is concatenated into the format string itself, so {1}
                    ' is CategoryId, e.g. 12 gives "DELETE FROM <table> WHERE <FO.INT_ID
                    ' column>=12"; the returned value is the affected-row count from
                    ' ExecuteNonQuery.
                    Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE " & FO.INT_ID & "={1}", VTableName, CategoryId), Me.ConnectionString)

                End If

            Catch ex As Exception
                Dim msg As String = ex.Message
                Console.WriteLine(msg)
                Throw New Exception(String.Format("No ha sido posible eliminar la informacion del estado: {0}", msg))
            End Try
        End Function

        ''' <summary>
        ''' Provee los registros que coincidan parcial o totalmente con los datos especificados.
        ''' </summary>
        ''' <param name="Category">Objeto con la informacion a consultar.</param>
        ''' <returns>Retorna un listado con los registros que coinciden parcial o totalmente con los datos especificados.</returns>
        Public Function FindBy(ByVal Category As CLS_ProductCategoryInfo) As List(Of CLS_ProductCategoryInfo)

            ' Works as a query by example: only properties that differ from a freshly constructed
            ' CLS_ProductCategoryInfo become conditions. It returns Nothing when Category is
            ' Nothing or no row matches, and throws when the table name cannot be resolved.
            Try
                If (Category IsNot Nothing) Then

                    Dim VTableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)

                    If Not String.IsNullOrEmpty(VTableName) Then

                        ' Comp exists only to supply the default value of each property for the
                        ' comparisons below.
                        Dim Comp As New CLS_ProductCategoryInfo
                        Dim SelectStm As New StringBuilder

                        With Category
                            ' The third argument makes the comparison case-insensitive, so a value
                            ' that differs from the default only in letter case adds no condition.
                            If (String.Compare(.Code, Comp.Code, True) <> 0) Then
                                ' Only conditions after the first get a leading " AND ", which
                                ' keeps the clause well formed whichever subset of properties is
                                ' set.
                                If (SelectStm.ToString.Trim <> String.Empty) Then SelectStm.Append(" AND ")
                                ' Single quotes are doubled before quoting, e.g. Code "O'Neil"
                                ' becomes 'O''Neil'; with Code "A1" and Name "Tools" set, the
                                ' clause reads "<code>='A1' AND <name>='Tools'".
                                SelectStm.AppendFormat("{0}='{1}'", FI.ProductCategoryCode, Replace(.Code, "'", "''"))
                            End If

                            If (String.Compare(.Description, Comp.Description, True) <> 0) Then
                                If (SelectStm.ToString.Trim <> String.Empty) Then SelectStm.Append(" AND ")
                                SelectStm.AppendFormat("{0}='{1}'", FI.ProductCategoryDescription, Replace(.Description, "'", "''"))
                            End If

                            ' Numeric filters are written without quotes.
                            If (.Id <> Comp.Id) Then
                                If (SelectStm.ToString.Trim <> String.Empty) Then SelectStm.Append(" AND ")
                                SelectStm.AppendFormat("{0}={1}", FO.INT_ID, .Id)
                            End If

                            If (String.Compare(.Name, Comp.Name, True) <> 0) Then
                                If (SelectStm.ToString.Trim <> String.Empty) Then SelectStm.Append(" AND ")
                                SelectStm.AppendFormat("{0}='{1}'", FI.ProductCategoryName, Replace(.Name, "'", "''"))
                            End If


                            If (.ParentId <> Comp.ParentId) Then
                                If (SelectStm.ToString.Trim <> String.Empty) Then SelectStm.Append(" AND ")
                                SelectStm.AppendFormat("{0}={1}", FI.ProductCategoryParentId, .ParentId)
                            End If

                        End With

                        ' The FO.BOOL_DELETE=0 condition is appended in every case, so rows with a
                        ' non-zero value in that column are never returned.
                        If (SelectStm.ToString.Trim <> String.Empty) Then
                            SelectStm.Append(" AND " & FO.BOOL_DELETE & "=0")
                        Else
                            ' "1=1" keeps the WHERE clause valid when no property was set, so an
                            ' all-default object lists every row that passes the FO.BOOL_DELETE
                            ' test.
                            SelectStm.Append("1=1 AND " & FO.BOOL_DELETE & "=0")
                        End If

                        ' Results are sorted by the category name column.
                        Dim Table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} ORDER BY {2}", VTableName, SelectStm.ToString, FI.ProductCategoryName), Me.ConnectionString)

                        If (Table IsNot Nothing) AndAlso (Table.Rows.Count > 0) Then
                            Dim Result As New List(Of CLS_ProductCategoryInfo)
                            For Each Row As DataRow In Table.Rows
                                ' Rows with a null id are skipped, so the list can be shorter than
                                ' the table.
                                If Not IsDBNull(Row(FO.INT_ID)) Then
                                    Result.Add(Me.GetEntityObject(Row))
                                End If
                            Next
                            Return Result
                        End If
                    Else
                        Throw New Exception("No hayinformacion relacionada.")
                    End If
                End If
            Catch ex As Exception
                ' The exception is rethrown as is, with no prefix and no console output.
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns only the name and parent-id columns, filtered on the column Estado equal to '1',
        ''' as a lightweight lookup table.
        ''' </summary>
        Public Function GetSimpleHelpTable() As System.Data.DataTable
            Dim result As DataTable = Nothing
            Try

                Dim VBoook As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim VTableName As String = VBoook.GetHeaderTableName(BookName)
                If (Not String.IsNullOrEmpty(VTableName)) Then
                    ' "ORDER BY 1" sorts by the first selected column, which is the category name.
                    result = SqlHelper.ExecuteDatatable(String.Format("SELECT {0}, {1} FROM {2} WHERE Estado='1' ORDER BY 1", FI.ProductCategoryName, FI.ProductCategoryParentId, VTableName), Me.ConnectionString)
                Else
                    ' A missing table name raises this exception, which the catch then wraps with
                    ' its prefix.
                    Throw New Exception("No existe la tabla maestra de idioma.")
                End If

            Catch ex As Exception
                Dim msg As String = "Error al obtener los idiomas: " & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return result

        End Function
        ''' <summary>
        ''' Same field list as Insert above, but written into the book chosen by BookId instead of
        ''' BookName; errors again propagate unwrapped.
        ''' </summary>
        Public Function Insert(ByVal BookId As Integer, ByVal ProductCategoryInfo As CLS_ProductCategoryInfo) As Integer

            If (ProductCategoryInfo IsNot Nothing) Then

                Dim Fields As New List(Of CLS_FieldValues)

                With ProductCategoryInfo
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryCode, .Code, FieldType.Clave))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryDescription, .Description, FieldType.Texto))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryName, .Name, FieldType.Texto))
                    Fields.Add(New CLS_FieldValues(FI.ProductCategoryParentId, CStr(.ParentId), FieldType.Numero))
                    Fields.Add(New CLS_FieldValues(FO.BOOL_ACTIVE, CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                End With

                Return Functions.InsertinBook(BookId, Fields, Nothing, ConnectionString)
            Else
                Throw New Exception("El producto no es valido.")
            End If

        End Function
        ''' <summary>
        ''' Same as Update above, but aimed at the book given by BookId, with the same Id handling
        ''' and error prefix.
        ''' </summary>
        Public Function Update(ByVal BookId As Integer, ByVal ProductCategoryInfo As CLS_ProductCategoryInfo) As Integer

            Try
                If (ProductCategoryInfo IsNot Nothing) Then

                    Dim Fields As New List(Of CLS_FieldValues)

                    With ProductCategoryInfo
                        Fields.Add(New CLS_FieldValues(FO.INT_ID, CStr(.Id), FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryCode, .Code, FieldType.Clave))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryDescription, .Description, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryName, .Name, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(FI.ProductCategoryParentId, CStr(.ParentId), FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(FO.BOOL_ACTIVE, CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                    End With

                    Return Functions.UpdateinBook(BookId, Fields, Nothing, ProductCategoryInfo.Id, ConnectionString)
                Else
                    Throw New Exception("El producto no es valido.")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar el producto: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

    End Class
End Namespace
