' Reads and writes the records of the "iIntegradorPestanas" book, where each row is a tab (page)
' tied to an integrator configuration through IdConfiguracion. The class never holds a table name:
' each read method passes BookName to CLS_MAESTRA.GetHeaderTableName, builds SQL text against the
' returned table and runs it through SqlHelper.ExecuteDatatable. Inserts and updates instead go
' through Functions.InsertinBook and Functions.UpdateinBook, keyed by the same BookName. Rows
' become CLS_IntegradorPestanasInfo objects only through GetEntityObject(DataRow). The only shared
' state is ConnectionString, which must be set before any call, either by the constructor or by
' the caller.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Text

Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_IntegradorPestanasDAL
    ''' <summary>
    ''' Book key used both to resolve the physical table name and to address the book in the insert
    ''' and update helpers, so renaming it moves every operation to a different book.
    ''' </summary>
    Public Const BookName As String = "iIntegradorPestanas"
    ''' <summary>
    ''' Read at call time by every method and handed to CLS_MAESTRA as well, so a value assigned
    ''' after construction takes effect on the next call.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Copies the system connection string only when CONFIG exists and its string is non-empty;
    ''' otherwise ConnectionString stays Nothing until the caller assigns it.
    ''' </summary>
    Public Sub New()
        If CONFIG Is Nothing = False AndAlso String.IsNullOrEmpty(CONFIG.SystemConnectionString) = False Then
            Me.ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the table exists but no row has this Id, and throws when the book's
    ''' table name resolves empty.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_IntegradorPestanasInfo
        Dim infoResult As CLS_IntegradorPestanasInfo = Nothing
        Try
            Dim maestraBLL = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim tableName = maestraBLL.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(tableName) = False Then
                ' The table name is bracketed, while Id is an Integer and is written into the text
                ' as a plain number.
                Dim sqlQuery As String = $" Select * From [{tableName}] Where id={Id} "
                Dim tbl = SqlHelper.ExecuteDatatable(sqlQuery, Me.ConnectionString)
                If tbl Is Nothing = False AndAlso tbl.Rows.Count > 0 Then
                    ' Only the first row is mapped, which matches a single row as long as Id is
                    ' unique in the table.
                    infoResult = GetEntityObject(tbl.Rows(0))
                End If
            Else
                Throw New Exception($"No se encuentra el libro: {BookName}")
            End If
        Catch ex As Exception
            Dim errorMessage = $"{ModEnums.MsgExcepcion} {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return infoResult
    End Function

    ''' <summary>
    ''' Looks up the Id of the tab whose IdConfiguracion and PageName both match exactly, returning
    ''' 0 when none does, so 0 doubles as "not found".
    ''' </summary>
    Public Function GetTabId_ByIntregadorIdAndTabName(idIntegrador As Integer, PageName As String) As Integer
        Dim infoResult As Integer = 0
        Try
            Dim maestraBLL = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim tableName = maestraBLL.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(tableName) = False Then
                ' A Nothing PageName is treated as an empty string, and each apostrophe is doubled
                ' so that a name such as O'Hara is sent as 'O''Hara'.
                Dim sqlQuery As String = $" Select * From [{tableName}] Where IdConfiguracion = {idIntegrador} and PageName = '{If(PageName, "").Replace("'", "''")}' "
                Dim tbl = SqlHelper.ExecuteDatatable(sqlQuery, Me.ConnectionString)
                If tbl Is Nothing = False AndAlso tbl.Rows.Count > 0 Then
                    ' The Id goes through ToString, Trim and CInt, so a DBNull Id yields an empty
                    ' string and CInt fails; the catch then wraps that failure.
                    infoResult = CInt(tbl.Rows(0)("Id").ToString.Trim())
                    Return infoResult
                End If
            Else
                Throw New Exception($"No se encuentra el libro: {BookName}")
            End If
        Catch ex As Exception
            Dim errorMessage = $"{ModEnums.MsgExcepcion} {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return infoResult
    End Function

    ''' <summary>
    ''' Maps one DataRow into a new info object; every column read here must exist in the row or the
    ''' indexer throws, and the catch rewraps that error.
    ''' </summary>
    Public Function GetEntityObject(Row As DataRow) As CLS_IntegradorPestanasInfo
        Dim rowInfo As CLS_IntegradorPestanasInfo
        Try
            ' A Nothing row is reported with MsgExcepcion_6, which the catch below then prefixes
            ' with MsgExcepcion.
            If Row Is Nothing Then
                Throw New Exception(ModEnums.MsgExcepcion_6)
            Else
                Dim newInfo As New CLS_IntegradorPestanasInfo()
                With newInfo
                    ' Each numeric column is copied only when it is not DBNull, so a NULL leaves
                    ' the property at whatever value the info object's constructor gave it.
                    If Not IsDBNull(Row("IdLibro")) Then
                        .BookId = CInt(Row("IdLibro"))
                    End If
                    If Not IsDBNull(Row("Id")) Then
                        .Id = CInt(Row("Id"))
                    End If
                    ' These three text columns are read without a DBNull check, because
                    ' DBNull.ToString returns an empty string, so a NULL becomes "" after Trim.
                    .PageDescription = Row("PageDescription").ToString().Trim()
                    .PageName = Row("PageName").ToString().Trim()
                    .RelationFieldName = Row("RelationFieldName").ToString().Trim()
                    If Not IsDBNull(Row("RelationType")) Then
                        ' The stored integer is cast straight to eRelationType, so a number
                        ' outside the enum's members is kept as that raw value and no error is
                        ' raised.
                        .RelationType = CType(CInt(Row("RelationType")), CLS_IntegradorPestanasInfo.eRelationType)
                    End If
                    If Not IsDBNull(Row("IdConfiguracion")) Then
                        .IdConfiguracion = CInt(Row("IdConfiguracion"))
                    End If
                    If Not IsDBNull(Row("ViewId")) Then
                        .ViewId = CInt(Row("ViewId"))
                    End If
                    If Not IsDBNull(Row("OrderIndex")) Then
                        .OrderIndex = CInt(Row("OrderIndex"))
                    End If
                    If Not IsDBNull(Row("CampoPadreRelacional")) Then
                        ' CampoPadreRelacional is read with CStr and is not trimmed, unlike the
                        ' other text columns.
                        .CampoPadreRelacional = CStr(Row("CampoPadreRelacional"))
                    End If
                End With
                rowInfo = newInfo
            End If
        Catch ex As Exception
            Dim errorMessage As String = $"{ModEnums.MsgExcepcion} {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return rowInfo
    End Function

    ''' <summary>
    ''' Sends every column except Id to Functions.InsertinBook, tagging each value as Numero or
    ''' Texto, and returns the integer that helper gives back.
    ''' </summary>
    Public Function Insert(Additional As CLS_IntegradorPestanasInfo) As Integer
        Dim insertId As Integer
        Try
            If Additional Is Nothing = False Then
                With Additional
                    Dim headerValues As New List(Of CLS_FieldValues)
                    ' The column names here must match the ones GetEntityObject(DataRow) reads, or
                    ' saved values will not come back on the next load.
                    headerValues.Add(New CLS_FieldValues("IdLibro", .BookId, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("PageDescription", .PageDescription, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("PageName", .PageName, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("RelationFieldName", .RelationFieldName, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("RelationType", .RelationType, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("IdConfiguracion", .IdConfiguracion, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("ViewId", .ViewId, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("OrderIndex", .OrderIndex, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("CampoPadreRelacional", .CampoPadreRelacional, ModEnums.FieldType.Texto))
                    insertId = Functions.InsertinBook(BookName, headerValues, Nothing, Me.ConnectionString)
                End With
            Else
                ' A Nothing argument is reported with MsgExcepcion_12 and rethrown with the
                ' MsgExcepcion_2 prefix.
                Throw New Exception(ModEnums.MsgExcepcion_12)
            End If
        Catch ex As Exception
            Dim errorMessage As String = $"{ModEnums.MsgExcepcion_2} {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return insertId
    End Function

    ''' <summary>
    ''' Unlike Insert, this sends Id both as a field and as the separate key argument, so the Id on
    ''' the object picks the row that UpdateinBook targets.
    ''' </summary>
    Public Function Update(Additional As CLS_IntegradorPestanasInfo) As Integer
        Dim NumRows As Integer
        Try
            If Additional Is Nothing = False Then
                With Additional
                    Dim headerValues As New List(Of CLS_FieldValues)
                    headerValues.Add(New CLS_FieldValues("Id", .Id, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("IdLibro", .BookId, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("PageDescription", .PageDescription, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("PageName", .PageName, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("RelationFieldName", .RelationFieldName, ModEnums.FieldType.Texto))
                    headerValues.Add(New CLS_FieldValues("RelationType", .RelationType, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("IdConfiguracion", .IdConfiguracion, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("ViewId", .ViewId, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("OrderIndex", .OrderIndex, ModEnums.FieldType.Numero))
                    headerValues.Add(New CLS_FieldValues("CampoPadreRelacional", .CampoPadreRelacional, ModEnums.FieldType.Texto))
                    ' NumRows receives whatever count UpdateinBook returns, and the method passes
                    ' it straight through.
                    NumRows = Functions.UpdateinBook(BookName, headerValues, Nothing, .Id, Me.ConnectionString)
                End With
            Else
                Throw New Exception(ModEnums.MsgExcepcion_12)
            End If
        Catch ex As Exception
            Dim errorMEssage As String = $"{ModEnums.MsgExcepcion_1} {ex.Message}"
            Console.WriteLine(errorMEssage)
            Throw New Exception(errorMEssage)
        End Try
        Return NumRows
    End Function

    ''' <summary>
    ''' Builds a WHERE clause from the probe object. A property becomes a filter only when it
    ''' differs from the same property on a freshly constructed info object, so default values act
    ''' as "don't care".
    ''' </summary>
    Public Function FindBy(Additional As CLS_IntegradorPestanasInfo) As List(Of CLS_IntegradorPestanasInfo)
        Dim infoResult As List(Of CLS_IntegradorPestanasInfo) = Nothing
        Try
            If Additional Is Nothing = False Then
                'Obtener el nombre de la maestra
                Dim maestraBLL = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                Dim tableName = maestraBLL.GetHeaderTableName(BookName)
                If String.IsNullOrEmpty(tableName) = True Then
                    ' A missing table returns Nothing here, where the other read methods throw.
                    Return Nothing
                End If
                ' Default-constructed object used only as the baseline for deciding which probe
                ' properties are set.
                Dim BaseAdditional = New CLS_IntegradorPestanasInfo()
                Dim ValuesCompare As New StringBuilder
                With Additional
                    '' NumericTypeDate Compare
                    If .BookId <> BaseAdditional.BookId Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ' Numeric filters are written with OperatorEqual and the value wrapped in
                        ' apostrophes, as in [IdLibro], the equality operator, then '5'.
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorEqual & SqlConstants.Apostrophe & "{1}" & SqlConstants.Apostrophe, "IdLibro", .BookId))
                    End If
                    '' NumericTypeDate Compare
                    If .Id <> BaseAdditional.Id Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorEqual & SqlConstants.Apostrophe & "{1}" & SqlConstants.Apostrophe, "Id", .Id))
                    End If
                    '' AlphaNumeric Compare
                    If .PageDescription.Trim.ToUpper <> BaseAdditional.PageDescription.Trim.ToUpper Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ' Text filters use OperatorSimilar with the value escaped by sqlEscape and
                        ' wrapped in % on both sides, so they match any row that contains the text
                        ' anywhere in the column.
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorSimilar & SqlConstants.Apostrophe & "%{1}%" & SqlConstants.Apostrophe, "PageDescription", PROCNASA.Funciones.sqlEscape(.PageDescription)))
                    End If
                    '' AlphaNumeric Compare
                    If .PageName.Trim.ToUpper <> BaseAdditional.PageName.Trim.ToUpper Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorSimilar & SqlConstants.Apostrophe & "%{1}%" & SqlConstants.Apostrophe, "PageName", PROCNASA.Funciones.sqlEscape(.PageName)))
                    End If
                    '' AlphaNumeric Compare
                    If .RelationFieldName.Trim.ToUpper <> BaseAdditional.RelationFieldName.Trim.ToUpper Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorSimilar & SqlConstants.Apostrophe & "%{1}%" & SqlConstants.Apostrophe, "RelationFieldName", PROCNASA.Funciones.sqlEscape(.RelationFieldName)))
                    End If
                    '' NumericTypeDate Compare
                    If .RelationType <> BaseAdditional.RelationType Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ' The enum is written as its integer value so that it compares against the
                        ' numeric RelationType column.
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorEqual & SqlConstants.Apostrophe & "{1}" & SqlConstants.Apostrophe, "RelationType", CInt(.RelationType)))
                    End If
                    '' NumericTypeDate Compare
                    If .IdConfiguracion <> BaseAdditional.IdConfiguracion Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorEqual & SqlConstants.Apostrophe & "{1}" & SqlConstants.Apostrophe, "IdConfiguracion", .IdConfiguracion))
                    End If
                    '' NumericTypeDate Compare
                    If .OrderIndex <> BaseAdditional.OrderIndex Then
                        If String.IsNullOrEmpty(ValuesCompare.ToString().Trim()) = False Then
                            ValuesCompare.Append(SqlConstants.Union)
                        End If
                        ValuesCompare.Append(String.Format(SqlConstants.BracketOpen & "{0}" & SqlConstants.BracketClose & SqlConstants.OperatorEqual & SqlConstants.Apostrophe & "{1}" & SqlConstants.Apostrophe, "OrderIndex", .OrderIndex))
                    End If
                End With
                If String.IsNullOrEmpty(ValuesCompare.ToString()) = False Then
                    ValuesCompare.Append(SqlConstants.Union)
                End If
                ' The Active condition is appended on every call, even for an all-default probe.
                ' Trace for a probe with only BookId=5 and PageName "Datos" set: the clause holds
                ' IdLibro equal '5', then Union, then PageName similar '%Datos%', then Union, then
                ' Active distinct from 'B'.
                ValuesCompare.Append(SqlConstants.BracketOpen & "Active" & SqlConstants.BracketClose & SqlConstants.OperatorDistinct & SqlConstants.Apostrophe & "B" & SqlConstants.Apostrophe)
                'Fin del WHERE
                'Traemos los datos
                Dim StrSQltrans = $"Select * From [{tableName}] {SqlConstants.wheretext}{ValuesCompare.ToString()} order by {"OrderIndex"} "
                Dim tbl = SqlHelper.ExecuteDatatable(StrSQltrans, Me.ConnectionString)
                ' Rows come back ordered by OrderIndex and are mapped one at a time, so a mapping
                ' error on any row aborts the whole search.
                If tbl Is Nothing = False AndAlso tbl.Rows.Count > 0 Then
                    Dim ListResult As New List(Of CLS_IntegradorPestanasInfo)
                    For Each fila As DataRow In tbl.Rows
                        ListResult.Add(GetEntityObject(fila))
                    Next
                    ' With no matching rows, infoResult stays Nothing rather than holding an empty
                    ' list, so callers must test for Nothing.
                    infoResult = ListResult
                End If
            Else
                Throw New Exception(ModEnums.MsgExcepcion_13)
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = $"{ModEnums.MsgExcepcion_4} {ex.Message}"
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
        Return infoResult
    End Function

    ''' <summary>
    ''' Produces a display table of every tab row with no Active filter, ordered by OrderIndex, with
    ''' column aliases chosen for presentation.
    ''' </summary>
    Public Function GetSimpleReport() As DataTable
        Dim tbl As DataTable
        Try
            Dim maestraBLL = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim tableName = maestraBLL.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(tableName) = False Then
                Dim strBuilder As New StringBuilder
                ' The NombreTemplate column holds the raw IdConfiguracion number, not a name.
                strBuilder.AppendLine($"select tb1.{"IdConfiguracion"} As NombreTemplate ")
                ' PageName and PageDescription are joined with CHAR(13) so that a grid can show
                ' them on two lines.
                strBuilder.AppendLine($", tb2.{"Id"}, tb1.{"PageName"} + CHAR(13) + tb1.{"PageDescription"} as Descripcion ")
                strBuilder.AppendLine($",'Relacionado: ' + tb1.{"RelationFieldName"} + CHAR(13) + 'Tipo: ' + CAST(tb1.{"RelationType"} as varchar)  as Relacion, tb1.{"OrderIndex"} ")
                ' IdOperador wraps tb2's Id in square brackets, so an Id of 7 becomes "[7]".
                strBuilder.AppendLine($", '[' + convert(nvarchar, tb2.{"Id"}) + ']' as IdOperador ")
                strBuilder.AppendLine($" From [{tableName}] tb1 ")
                ' Self-join on the same table: tb2 is the row whose Id equals tb1's IdLibro. A row
                ' with no such match still appears, with tb2's columns NULL.
                strBuilder.AppendLine($" left join {tableName} tb2 on tb1.{"IdLibro"} = tb2.{"Id"} ")
                strBuilder.AppendLine($" order by tb1.{"OrderIndex"} ")
                tbl = SqlHelper.ExecuteDatatable(strBuilder.ToString(), Me.ConnectionString)
            Else
                Throw New Exception($"No se encuentra el libro: {BookName}")
            End If
        Catch ex As Exception
            ' Errors here use a fixed Spanish message instead of the ModEnums prefixes used by the
            ' other methods.
            Dim errorMessage = $"No se pudo obtener la información del módulo. Error: {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return tbl
    End Function

    ''' <summary>
    ''' Same report as GetSimpleReport, narrowed to the rows of one configuration.
    ''' </summary>
    Public Function GetSimpleReportByIdConfig(idConfig As Integer) As DataTable
        Dim tbl As DataTable
        Try
            Dim maestraBLL = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
            Dim tableName = maestraBLL.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(tableName) = False Then
                Dim strBuilder As New StringBuilder
                strBuilder.AppendLine($"select tb1.{"IdConfiguracion"} As NombreTemplate ")
                strBuilder.AppendLine($", tb2.{"Id"}, tb1.{"PageName"} + CHAR(13) + tb1.{"PageDescription"} as Descripcion ")
                strBuilder.AppendLine($",'Relacionado: ' + tb1.{"RelationFieldName"} + CHAR(13) + 'Tipo: ' + CAST(tb1.{"RelationType"} as varchar)  as Relacion, tb1.{"OrderIndex"} ")
                strBuilder.AppendLine($", '[' + convert(nvarchar, tb2.{"Id"}) + ']' as IdOperador ")
                strBuilder.AppendLine($" From [{tableName}] tb1 ")
                strBuilder.AppendLine($" left join {tableName} tb2 on tb1.{"IdLibro"} = tb2.{"Id"} ")
                ' The only difference from GetSimpleReport is this filter on tb1's
                ' IdConfiguracion. The value is an Integer written into the text as a number.
                strBuilder.AppendLine($" where tb1.{"IdConfiguracion"} = {idConfig} ")
                strBuilder.AppendLine($" order by tb1.{"OrderIndex"} ")
                tbl = SqlHelper.ExecuteDatatable(strBuilder.ToString(), Me.ConnectionString)
            Else
                Throw New Exception($"No se encuentra el libro: {BookName}")
            End If
        Catch ex As Exception
            Dim errorMessage = $"No se pudo obtener la información del módulo. Error: {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
        Return tbl
    End Function

End Class
End Namespace
