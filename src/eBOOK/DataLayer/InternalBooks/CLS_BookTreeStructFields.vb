' Reads, searches, writes and clears rows of the table behind the "TreeStructFields_Sist" book,
' mapping each row to a CLS_BookTreeStructFieldInfo holding a tree configuration id, field name,
' description and sort order. Both lookups resolve the physical table name through
' Functions.GetHeaderTableName, build SQL text inline, and convert every returned DataRow through
' the DataRow overload of GetEntityObject. Insert and Update pass a list of column, value and type
' entries to the book-level InsertinBook and UpdateinBook helpers instead of writing SQL.
' ClearPreviousFields deletes all rows sharing one TreeCfgId. Errors are written to the console
' and thrown again, except in Update, which returns -1.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBOOK.DataLayer.InternalBooks
    Public Class CLS_BookTreeStructFields
        ''' <summary>
        ''' Every method either passes this logical book name to the book helpers or resolves it to
        ''' the physical table name, so changing it retargets all of them at once.
        ''' </summary>
        Public Const BookName = "TreeStructFields_Sist"

        ''' <summary>
        ''' Returns Nothing when the table name cannot be resolved or no row has this Id; database
        ''' errors are logged and thrown again. Id is a Long formatted directly into the SQL, so it
        ''' needs no quoting.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Id As Long) As CLS_BookTreeStructFieldInfo
            Dim Result As CLS_BookTreeStructFieldInfo = Nothing
            Try
                Dim HistoricoName As String = Functions.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HistoricoName) Then
                    ' The lookup by key goes through SQLDisconectedSchema, whereas FindBy and
                    ' ClearPreviousFields use SqlHelper; all of them run against the system
                    ' connection string.
                    Dim Dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = {2}", HistoricoName, _
                                                                          "Id", Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then
                        ' Only the first row is mapped, so Id is expected to identify a single
                        ' row.
                        Result = CLS_BookTreeStructFields.GetEntityObject(Dt.Rows(0))
                    End If
                End If
            Catch ex As System.Exception
                Console.WriteLine(String.Format("GetEntityObject() - Problemas al leer  objeto de tipo CLS_BookTreeStructFieldInfo: {0}", ex.Message))
                Throw ex
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' A null row throws, and that error is logged and thrown again. A DBNull numeric column
        ''' leaves the property at the value a new object starts with, which is the same value
        ''' FindBy treats as "not set".
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Row As System.Data.DataRow) As CLS_BookTreeStructFieldInfo
            Try
                Dim Result As New CLS_BookTreeStructFieldInfo
                If Not Row Is Nothing Then
                    With Result
                        If Not IsDBNull(Row("Id")) Then
                            ' Id is converted to Integer here even though the lookup by key
                            ' accepts a Long.
                            .Id = CType(Row("Id"), Integer)
                        End If
                        If Not IsDBNull(Row("TreeCfgId")) Then
                            .TreeCfgId = CType(Row("TreeCfgId"), Integer)
                        End If
                        ' Text columns are not checked for DBNull because DBNull.ToString() yields
                        ' an empty string, so a null FieldName becomes "" rather than failing.
                        ' Trim removes padding such as that of fixed-width columns.
                        .FieldName = Row("FieldName").ToString().Trim
                        .FieldDescription = Row("FieldDescription").ToString().Trim
                        If Not IsDBNull(Row("Order")) Then
                            .Order = CType(Row("Order"), Integer)
                        End If
                    End With
                Else
                    Throw New Exception("La fila es nula, no tiene informacion suficiente para buscar el Objeto.")
                End If
                Return Result
            Catch ex As System.Exception
                Console.WriteLine(String.Format("GetEntityObject() - Problemas al leer  objeto de tipo CLS_BookTreeStructFieldInfo: {0}", ex.Message))
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Id is not sent, so the new row's key is left to InsertinBook, whose return value is
        ''' passed back as an Integer. Failures are logged and thrown again.
        ''' </summary>
        Public Shared Function Insert(ByVal FieldCfg As CLS_BookTreeStructFieldInfo) As Integer
            Try
                Dim _ListFieldValues As New List(Of CLS_FieldValues)

                With FieldCfg
                    ' The column names must match the ones GetEntityObject reads back, or saved
                    ' values will not round-trip.
                    _ListFieldValues.Add(New CLS_FieldValues("TreeCfgId", .TreeCfgId, ModEnums.FieldType.Numero))
                    _ListFieldValues.Add(New CLS_FieldValues("FieldName", .FieldName, ModEnums.FieldType.Texto))
                    _ListFieldValues.Add(New CLS_FieldValues("FieldDescription", .FieldDescription, ModEnums.FieldType.Texto))
                    _ListFieldValues.Add(New CLS_FieldValues("Order", .Order, ModEnums.FieldType.Numero))
                End With

                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _ListFieldValues, Nothing)
            Catch ex As Exception
                Console.WriteLine(String.Format("Insert() - Problemas al registrar la Configuracion del Arbol Estructurado : {0}", ex.Message))
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Id is sent both in the value list and as the row-key argument. Unlike Insert, any error
        ''' is swallowed and -1 is returned, so callers must check for -1 rather than catch an
        ''' exception.
        ''' </summary>
        Public Shared Function Update(ByVal FieldCfgInfo As CLS_BookTreeStructFieldInfo) As Long
            Try
                Dim _ListFieldValues As New List(Of CLS_FieldValues)

                With FieldCfgInfo
                    _ListFieldValues.Add(New CLS_FieldValues("Id", .Id, ModEnums.FieldType.Numero))
                    _ListFieldValues.Add(New CLS_FieldValues("TreeCfgId", .TreeCfgId, ModEnums.FieldType.Numero))
                    _ListFieldValues.Add(New CLS_FieldValues("FieldName", .FieldName, ModEnums.FieldType.Texto))
                    _ListFieldValues.Add(New CLS_FieldValues("FieldDescription", .FieldDescription, ModEnums.FieldType.Texto))
                    _ListFieldValues.Add(New CLS_FieldValues("Order", .Order, ModEnums.FieldType.Numero))
                End With

                Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _ListFieldValues, Nothing, FieldCfgInfo.Id)
            Catch ex As Exception
                Console.WriteLine(String.Format("Update() - Problemas al actualizar la Configuracion del Arbol Estructurado : {0}", ex.Message))
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Searches by example: each property that differs from a freshly built
        ''' CLS_BookTreeStructFieldInfo adds an equality condition, and the conditions are joined
        ''' with AND. For example, TreeCfgId = 5 and FieldName = "Code" with all else default gives
        ''' WHERE TreeCfgId = 5 AND FieldName = 'Code' AND Id &gt;= 0 ORDER BY [Order]. No match
        ''' returns Nothing, not an empty list. Null criteria or an unresolved table throw, and
        ''' every error is thrown again as a new Exception that keeps only the message.
        ''' </summary>
        Public Shared Function FindBy(ByVal FieldCfgInfo As CLS_BookTreeStructFieldInfo) As List(Of CLS_BookTreeStructFieldInfo)
            Dim Result As List(Of CLS_BookTreeStructFieldInfo) = Nothing
            Try
                If (Not FieldCfgInfo Is Nothing) Then
                    Dim _nombreTablaDatos As String = Functions.GetHeaderTableName(BookName)
                    If Not String.IsNullOrEmpty(_nombreTablaDatos) Then
                        Dim CmdTxt As New StringBuilder
                        'buscamos por los parametros que no sean iniciales
                        Dim ObjAux = New CLS_BookTreeStructFieldInfo
                        With FieldCfgInfo
                            If .TreeCfgId <> ObjAux.TreeCfgId Then
                                ' The AND separator is added only after an earlier condition, so
                                ' the clause stays well formed for any subset of set properties.
                                If CmdTxt.ToString().Trim() <> String.Empty Then
                                    CmdTxt.Append(" AND ")
                                End If
                                CmdTxt.Append(String.Format("{0} = {1}", "TreeCfgId", .TreeCfgId))
                            End If
                            ' The comparison is trimmed and case-insensitive, so a name that
                            ' differs from the default only in case or surrounding spaces counts
                            ' as unset and adds no filter.
                            If .FieldName.Trim().ToUpper() <> ObjAux.FieldName.Trim.ToUpper() Then
                                If CmdTxt.ToString().Trim() <> String.Empty Then
                                    CmdTxt.Append(" AND ")
                                End If
                                ' Single quotes are doubled so that a value such as it's is sent
                                ' as 'it''s' and stays inside the SQL string literal.
                                CmdTxt.Append(String.Format("{0} = '{1}'", "FieldName", .FieldName.Replace("'", "''")))
                            End If
                            If .FieldDescription.Trim().ToUpper() <> ObjAux.FieldDescription.Trim.ToUpper() Then
                                If CmdTxt.ToString().Trim() <> String.Empty Then
                                    CmdTxt.Append(" AND ")
                                End If
                                CmdTxt.Append(String.Format("{0} = '{1}'", "FieldDescription", .FieldDescription.Replace("'", "''")))
                            End If

                            If .Id <> ObjAux.Id Then
                                If CmdTxt.ToString().Trim() <> String.Empty Then
                                    CmdTxt.Append(" AND ")
                                End If
                                CmdTxt.Append(String.Format("{0} = {1}", "Id", .Id))
                            End If
                            If .Order <> ObjAux.Order Then
                                If CmdTxt.ToString().Trim() <> String.Empty Then
                                    CmdTxt.Append(" AND ")
                                End If
                                ' Order is bracketed because ORDER is a reserved SQL word; the
                                ' ORDER BY clause brackets it for the same reason.
                                CmdTxt.Append(String.Format("{0} = {1}", "[Order]", .Order))
                            End If
                        End With
                        If CmdTxt.ToString().Trim() <> String.Empty Then
                            CmdTxt.Append(" AND ")
                        End If
                        ' This condition is always appended, so the WHERE clause is never empty.
                        ' With no criteria set, the query returns every row whose Id is not
                        ' negative, sorted by Order.
                        CmdTxt.Append(String.Format("{0} >= 0", "Id"))
                        Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} ORDER BY {2}", _nombreTablaDatos, CmdTxt.ToString, "[Order]"), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                            Dim ListaCfg As New List(Of CLS_BookTreeStructFieldInfo)
                            For Each Fila As DataRow In dt.Rows
                                ListaCfg.Add(CLS_BookTreeStructFields.GetEntityObject(Fila))
                            Next
                            Result = ListaCfg
                        End If
                    Else
                        Throw New Exception(String.Format("No se pudo encontrar el libro {0}", BookName))
                    End If
                Else
                    Throw New Exception("El objeto que se desea utilizar para buscar una fila por la llave primaria es nulo.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Problemas al buscar una Fila en la Tabla = {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Deletes all rows whose TreeCfgId matches. The delete runs through ExecuteScalar and its
        ''' result is ignored, so True is returned even when no rows were removed. An unresolved
        ''' table or a database error throws.
        ''' </summary>
        Public Shared Function ClearPreviousFields(ByVal TreeCfgId As Integer) As Boolean
            Dim Result As Boolean
            Try
                Dim HistoricoName As String = Functions.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HistoricoName) Then
                    SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE {1} = {2}", HistoricoName, _
                                                        "TreeCfgId", TreeCfgId), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Return True
                Else
                    Throw New Exception(String.Format("No se encuentra el libro {0}", HistoricoName))
                End If
            Catch ex As System.Exception
                Dim msg As String = String.Format("Problemas al limpiar datos Previos= {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Result
        End Function

    End Class
End Namespace
