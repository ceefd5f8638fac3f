' Reads and writes template header pages, mapping rows of the header table behind the book named
' by BookName to and from CLS_TemplateHeaderPageInfo objects. Reads look up the table name with
' GetHeaderTableName, run a SELECT and turn each row into an entity through the DataRow overload
' of GetEntityObject. Writes build a list of field, value and type entries and hand it with
' BookName to InsertinBook or UpdateinBook. Every method catches any failure, writes a message
' naming the method to the console and throws a new exception carrying only that message.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports System.Text

Namespace eBook.DataLayer.InternalBooks
    Public Class CLS_Template_HDR_Page

        ''' <summary>
        ''' Book key that all four operations pass to the shared data layer, so changing it
        ''' retargets every read and write here.
        ''' </summary>
        Public Const BookName As String = "TemplatePages_Sist"

        ''' <summary>
        ''' Returns the first row whose Id equals PageId, or Nothing when no row matches, because
        ''' that branch falls through to the end of the function.
        ''' </summary>
        Public Shared Function GetEntityObject(PageId As Integer) As CLS_TemplateHeaderPageInfo
            Try

                Dim tableName As String = eBOOK.DataLayer.GetHeaderTableName(BookName)

                If Not String.IsNullOrEmpty(tableName) Then
                    ' PageId is an Integer, so formatting it into the SQL text yields only digits
                    ' and an optional minus sign. If several rows share the id, only the first one
                    ' is used.
                    Dim _table As DataTable = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("select * from {0} where {1}={2} ", tableName, Fields.Id, PageId), CONFIG.SystemConnectionString)
                    If _table IsNot Nothing AndAlso _table.Rows.Count > 0 Then
                        Return GetEntityObject(_table.Rows(0))
                    Else
                        'none
                    End If
                Else
                    ' This exception is caught just below and rewrapped, so the caller sees the
                    ' method prefix followed by this text.
                    Throw New Exception(String.Format("No se encontro la tabla de propiedades {0}", tableName))
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN FUNCIÓN GetEntityObject de CLS_Template_HDR_Page => {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Id is read without a DBNull check, so a null Id makes the assignment fail. A DBNull
        ''' TemplateId or OrderNum leaves the entity's default value in place. A DBNull Name or
        ''' Description becomes an empty string through ToString.
        ''' </summary>
        Public Shared Function GetEntityObject(Row As DataRow) As CLS_TemplateHeaderPageInfo
            Try
                If Row IsNot Nothing Then
                    Dim _entity As New CLS_TemplateHeaderPageInfo
                    With _entity
                        .Id = Row(eBook.DataLayer.Fields.Id)
                        If Not IsDBNull(Row(eBook.DataLayer.Fields.TemplateId)) Then
                            .TemplateId = Row(eBook.DataLayer.Fields.TemplateId)
                        End If
                        .Name = Row(eBook.DataLayer.Fields.Name).ToString.Trim
                        .Description = Row(eBook.DataLayer.Fields.Description).ToString.Trim
                        If Not IsDBNull(Row(eBook.DataLayer.Fields.OrderNum)) Then
                            .Order = Row(eBook.DataLayer.Fields.OrderNum)
                        End If
                    End With
                    Return _entity
                Else
                    Throw New Exception("Fila indefinida")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN FUNCIÓN GetEntityObject de CLS_Template_HDR_Page => {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' The Id is not sent. The return value is whatever InsertinBook returns for the new row.
        ''' Order and TemplateId are tagged Numero and the text fields Texto, which tells the data
        ''' layer how to write each value.
        ''' </summary>
        Public Shared Function Insert(Page As CLS_TemplateHeaderPageInfo) As Integer
            Try
                If Page IsNot Nothing Then

                    Dim _fields As New List(Of Common.DataLayer.CLS_FieldValues)
                    With Page
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.Description, .Description, eBook.DataLayer.ModEnums.FieldType.Texto))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.Name, .Name, eBook.DataLayer.ModEnums.FieldType.Texto))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.OrderNum, .Order, eBook.DataLayer.ModEnums.FieldType.Numero))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.TemplateId, .TemplateId, eBook.DataLayer.ModEnums.FieldType.Numero))
                    End With

                    Insert = eBOOK.DataLayer.InsertinBook(BookName, _fields, Nothing)

                Else
                    Throw New Exception("Fila indefinida")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN FUNCIÓN Insert de CLS_Template_HDR_Page => {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' The field list includes the Id, and Math.Abs(Page.Id) is passed separately as the last
        ''' argument. For example, Id -7 passes 7 there while the field list still carries -7.
        ''' </summary>
        Public Shared Function Update(Page As CLS_TemplateHeaderPageInfo) As Integer
            Try
                If Page IsNot Nothing Then

                    Dim _fields As New List(Of Common.DataLayer.CLS_FieldValues)
                    With Page
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.Id, .Id, eBook.DataLayer.ModEnums.FieldType.Numero))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.Description, .Description, eBook.DataLayer.ModEnums.FieldType.Texto))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.Name, .Name, eBook.DataLayer.ModEnums.FieldType.Texto))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.OrderNum, .Order, eBook.DataLayer.ModEnums.FieldType.Numero))
                        _fields.Add(New Common.DataLayer.CLS_FieldValues(eBook.DataLayer.Fields.TemplateId, .TemplateId, eBook.DataLayer.ModEnums.FieldType.Numero))
                    End With

                    Update = eBOOK.DataLayer.UpdateinBook(BookName, _fields, Nothing, Math.Abs(Page.Id))

                Else
                    Throw New Exception("Fila indefinida")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN FUNCIÓN Insert de CLS_Template_HDR_Page => {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Query by example: a fresh CLS_TemplateHeaderPageInfo supplies the default values, and
        ''' each property of Page that differs from its default adds an equality condition. A
        ''' property equal to its default cannot be used as a filter. Results are sorted by
        ''' OrderNum. Nothing is returned when no rows match or when the table name is empty, unlike
        ''' GetEntityObject, which throws in that case.
        ''' </summary>
        Public Shared Function FindBy(Page As CLS_TemplateHeaderPageInfo) As List(Of CLS_TemplateHeaderPageInfo)
            Try
                If Page IsNot Nothing Then

                    Dim tableName As String = eBOOK.DataLayer.GetHeaderTableName(BookName)

                    If Not String.IsNullOrEmpty(tableName) Then

                        Dim entity As New CLS_TemplateHeaderPageInfo
                        ' Starting with 1=1 lets every condition be appended with a leading "
                        ' and", whether or not any came before it.
                        Dim _where As New StringBuilder("where 1=1 ")

                        With Page
                            ' Text fields are compared trimmed and upper-cased, so a Description
                            ' differing from the default only in case or surrounding spaces adds
                            ' no condition. Each value, numbers included, goes through sqlEscape
                            ' and is quoted. With only Order set to 3, the clause becomes "where
                            ' 1=1  and <OrderNum field>='3'".
                            If .Description.Trim.ToUpper <> entity.Description.Trim.ToUpper Then _where.Append(String.Format(" and {0}='{1}'", eBook.DataLayer.Fields.Description, sqlEscape(.Description)))
                            If .Id <> entity.Id Then _where.Append(String.Format(" and {0}='{1}'", eBook.DataLayer.Fields.Id, sqlEscape(.Id)))
                            If .Name.Trim.ToUpper <> entity.Name.Trim.ToUpper Then _where.Append(String.Format(" and {0}='{1}'", eBook.DataLayer.Fields.Name, sqlEscape(.Name)))
                            If .Order <> entity.Order Then _where.Append(String.Format(" and {0}='{1}'", eBook.DataLayer.Fields.OrderNum, sqlEscape(.Order)))
                            If .TemplateId <> entity.TemplateId Then _where.Append(String.Format(" and {0}='{1}'", eBook.DataLayer.Fields.TemplateId, sqlEscape(.TemplateId)))

                        End With

                        ' The query runs through SqlHelper, while the Id lookup above uses
                        ' SQLDisconectedSchema.
                        Dim _table As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} {1} order by {2}", tableName, _where.ToString, eBook.DataLayer.Fields.OrderNum), CONFIG.SystemConnectionString)
                        If _table IsNot Nothing AndAlso _table.Rows.Count > 0 Then
                            Dim _list As New List(Of CLS_TemplateHeaderPageInfo)
                            For Each _row As DataRow In _table.Rows
                                ' Each row goes through the same mapping as a single lookup, so
                                ' one row with a null Id makes the whole search throw.
                                _list.Add(GetEntityObject(_row))
                            Next
                            Return _list
                        Else
                            'nada, puede retornar INDEFINIDO
                        End If

                    Else
                        'no existe la tabla
                    End If

                Else
                    Throw New Exception("Objeto indefinido")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN FUNCIÓN FindBy de CLS_Template_HDR_Page => {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
