' Reads and writes CLS_CustomerAdditionalInfo records kept in the eBOOK book found by the key
' ag.ec(1335821308), converting between DataRow columns and entity objects. Reads first resolve
' the book's header table name, then query it through SQLDisconectedSchema with
' SystemConnectionString. Insert and Update do not write SQL; they pass a list of typed field
' values to the eBOOK insert and update functions. GetEntityObject(Id) and FindBy both send their
' rows through GetEntityObject(Row), so the column mapping lives in one place. Every public method
' catches any exception, writes a formatted message to the console and throws a new Exception that
' carries only that message.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text

Namespace CRM.DataLayer
    Public Class CLS_CustomerAdditionalDAL
        Public Const BookName As String = "iCRM_AdditionalInfo"

        ''' <summary>
        ''' Loads one record by Id. It resolves the header table, runs a formatted query with the
        ''' table name and Id, and maps only the first returned row. It returns Nothing when the
        ''' query finds no rows, but throws when the table name cannot be resolved.
        ''' </summary>
        Public Shared Function GetEntityObject(Id As Integer) As CLS_CustomerAdditionalInfo
            Dim Result As CLS_CustomerAdditionalInfo = Nothing
            Try
                Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(ag.ec(1335821308))
                If Not String.IsNullOrEmpty(TableName) Then
                    ' The table name and Id fill the template's two placeholders. Any matching
                    ' rows after the first are ignored.
                    Dim dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format(ag.ec(1335851770), TableName, Id), SystemConnectionString)
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Result = GetEntityObject(dt.Rows(0))
                    End If
                Else
                    ' This throw happens inside the Try, so the Catch below wraps its message
                    ' again before it reaches the caller.
                    Throw New Exception(String.Format(ag.ec(1335851726), ag.ec(1335821308)))
                End If
            Catch ex As Exception
                ' Only ex.Message is kept; the original exception's type and stack trace are not
                ' attached. If the failure came from GetEntityObject(Row), its message was already
                ' formatted there and is formatted a second time here.
                Dim ErrMsg As String = String.Format(ag.ec(1335821282), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Maps one DataRow to a new CLS_CustomerAdditionalInfo. Integer and enum columns holding
        ''' DBNull are skipped, so the property keeps its constructor value. Text columns go through
        ''' ToString, which turns DBNull into an empty string, and then Trim.
        ''' </summary>
        Public Shared Function GetEntityObject(Row As DataRow) As CLS_CustomerAdditionalInfo
            Dim Result As CLS_CustomerAdditionalInfo
            Try
                If Row IsNot Nothing Then
                    Dim Additional As New CLS_CustomerAdditionalInfo
                    With Additional
                        If Not IsDBNull(Row(ag.ec(1335820845))) Then
                            .BookId = CInt(Row(ag.ec(1335820845)))
                        End If

                        If Not IsDBNull(Row(ag.ec(1335849447))) Then
                            .Id = CInt(Row(ag.ec(1335849447)))
                        End If

                        .PageDescription = Row(ag.ec(1335820832)).ToString.Trim
                        .PageName = Row(ag.ec(1335820810)).ToString.Trim
                        .RelationFieldName = Row(ag.ec(1335820923)).ToString.Trim
                        If Not IsDBNull(Row(ag.ec(1335820903))) Then
                            ' The stored integer is cast to eRelationType, so a column value of 2
                            ' becomes the member whose value is 2. CType does not reject an
                            ' integer that has no matching member.
                            .RelationType = CType(CInt(Row(ag.ec(1335820903))), CLS_CustomerAdditionalInfo.eRelationType)
                        End If

                        If Not IsDBNull(Row(ag.ec(1335820884))) Then
                            .ViewId = CInt(Row(ag.ec(1335820884)))
                        End If

                    End With
                    Result = Additional
                Else
                    ' A Nothing row is treated as an error rather than returning Nothing, and the
                    ' Catch then wraps this throw again.
                    Throw New Exception(ag.ec(1335852384))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335821282), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Adds a record through InsertinBook, passing each property as a column key, a value and a
        ''' field type. Id is not sent. The Integer returned is whatever InsertinBook returns.
        ''' </summary>
        Public Shared Function Insert(Additional As CLS_CustomerAdditionalInfo) As Integer
            Dim Result As Integer
            Try
                If Additional IsNot Nothing Then
                    With Additional
                        Dim Valores As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        ' Numeric properties are converted to strings and tagged Numero, and text
                        ' properties are tagged Texto, so InsertinBook receives every value as
                        ' text plus a type.
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820845), CStr(.BookId), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820832), .PageDescription, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820810), .PageName, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820923), .RelationFieldName, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        ' RelationType goes through CInt and then CStr, so a member with value 2
                        ' is sent as "2". This matches the integer cast back in
                        ' GetEntityObject(Row).
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820903), CStr(CInt(.RelationType)), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820884), CStr(.ViewId), eBOOK.DataLayer.ModEnums.FieldType.Numero))

                        Result = eBOOK.DataLayer.Functions.InsertinBook(ag.ec(1335821308), Valores, Nothing)
                    End With
                Else
                    ' A Nothing argument throws, and the Catch wraps it using the insert error
                    ' template.
                    Throw New Exception(ag.ec(1335852468))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335820871), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Sends every field, with Id first, in the same order Insert uses, and passes .Id again as
        ''' the last UpdateinBook argument. The Integer returned is whatever UpdateinBook returns.
        ''' </summary>
        Public Shared Function Update(Additional As CLS_CustomerAdditionalInfo) As Integer
            Dim Result As Integer
            Try
                If Additional IsNot Nothing Then
                    With Additional
                        Dim Valores As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335849447), CStr(.Id), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820845), CStr(.BookId), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820832), .PageDescription, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820810), .PageName, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820923), .RelationFieldName, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820903), CStr(CInt(.RelationType)), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335820884), CStr(.ViewId), eBOOK.DataLayer.ModEnums.FieldType.Numero))

                        Result = eBOOK.DataLayer.Functions.UpdateinBook(ag.ec(1335821308), Valores, Nothing, .Id)
                    End With
                Else
                    Throw New Exception(ag.ec(1335852468))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335820955), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Query-by-example search. Each compared property that differs from a default-constructed
        ''' CLS_CustomerAdditionalInfo becomes one condition, and conditions are joined with the
        ''' ag.ec(1335842519) separator. Numeric fields use template ag.ec(1335842507), and text
        ''' fields use ag.ec(1335844210) after Funciones.sqlEscape. ViewId is not compared.
        ''' </summary>
        Public Shared Function FindBy(Additional As CLS_CustomerAdditionalInfo) As List(Of CLS_CustomerAdditionalInfo)
            Dim Result As List(Of CLS_CustomerAdditionalInfo) = Nothing
            Try
                If Additional IsNot Nothing Then
                    Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(ag.ec(1335821308))
                    ' If the table name cannot be resolved, the method leaves the Try early and
                    ' returns Nothing without an exception, unlike GetEntityObject(Id).
                    If String.IsNullOrEmpty(TableName) Then Exit Try
                    ' NullInfo supplies the values that mean "no filter". A property left at its
                    ' constructor value is ignored, even when that value is the one the caller
                    ' wants to match.
                    Dim NullInfo As New CLS_CustomerAdditionalInfo
                    Dim wClause As New StringBuilder
                    With Additional
                        If .BookId <> NullInfo.BookId Then
                            ' The separator is added only when the builder already holds text, so
                            ' the first condition has none in front of it.
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335842507), ag.ec(1335820845), .BookId))
                        End If
                        If .Id <> NullInfo.Id Then
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335842507), ag.ec(1335849447), .Id))
                        End If
                        ' Text fields are compared ignoring case and surrounding spaces, but the
                        ' untrimmed value is what gets escaped into the query.
                        If .PageDescription.Trim.ToUpper <> NullInfo.PageDescription.Trim.ToUpper Then
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335844210), ag.ec(1335820832), Funciones.sqlEscape(.PageDescription)))
                        End If
                        If .PageName.Trim.ToUpper <> NullInfo.PageName.Trim.ToUpper Then
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335844210), ag.ec(1335820810), Funciones.sqlEscape(.PageName)))
                        End If
                        If .RelationFieldName.Trim.ToUpper <> NullInfo.RelationFieldName.Trim.ToUpper Then
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335844210), ag.ec(1335820923), Funciones.sqlEscape(.RelationFieldName)))
                        End If
                        If .RelationType <> NullInfo.RelationType Then
                            If Not String.IsNullOrEmpty(wClause.ToString.Trim) Then
                                wClause.Append(ag.ec(1335842519))
                            End If
                            wClause.Append(String.Format(ag.ec(1335842507), ag.ec(1335820903), CInt(.RelationType)))
                        End If

                    End With
                    ' Example: with BookId 5 and PageName set, the builder holds the BookId
                    ' condition, a separator and the PageName condition, followed by one more
                    ' separator and the fixed ag.ec(1335852093) fragment. With no filter set, only
                    ' the fixed fragment is appended, so the clause is never empty.
                    If Not String.IsNullOrEmpty(wClause.ToString) Then
                        wClause.Append(ag.ec(1335842519))
                    End If
                    wClause.Append(ag.ec(1335852093))
                    ' The template receives the table name, the built clause and, as its third
                    ' argument, the PageDescription column key.
                    Dim dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format(ag.ec(1335852075), TableName, wClause.ToString, ag.ec(1335820832)), SystemConnectionString)
                    ' An empty result leaves Result as Nothing, not an empty list, so callers must
                    ' check for Nothing.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim FoundList As New List(Of CLS_CustomerAdditionalInfo)
                        For Each Row As DataRow In dt.Rows
                            FoundList.Add(GetEntityObject(Row))
                        Next
                        Result = FoundList
                    End If
                Else
                    Throw New Exception(ag.ec(1335852155))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335852547), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Returns the header table's data as a raw DataTable from a multi-line query, with
        ''' AppendLine putting each template on its own line. Column names come from the same ag.ec
        ''' keys the mapping methods use, so changing a column key affects both.
        ''' </summary>
        Public Shared Function GetSimpleReport() As DataTable
            Dim Result As DataTable
            Try
                Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(ag.ec(1335821308))
                If Not String.IsNullOrEmpty(TableName) Then
                    Dim sQry As New StringBuilder
                    sQry.AppendLine(ag.ec(1335821039))
                    sQry.AppendLine(String.Format(ag.ec(1335821025), ag.ec(1335849447), ag.ec(1335821624)))
                    sQry.AppendLine(String.Format(ag.ec(1335821609), ag.ec(1335820810), ag.ec(1335820832)))
                    sQry.AppendLine(String.Format(ag.ec(1335821570), ag.ec(1335820923), ag.ec(1335820903)))
                    sQry.AppendLine(String.Format(ag.ec(1335821717), TableName))
                    sQry.AppendLine(String.Format(ag.ec(1335821818), ag.ec(1335820845)))
                    sQry.AppendLine(String.Format(ag.ec(1335821358), ag.ec(1335849447)))
                    Result = SQLDisconectedSchema.ExecuteDatatable(sQry.ToString, SystemConnectionString)
                Else
                    ' Unlike FindBy, a missing table name is reported here as an exception, which
                    ' the Catch then wraps.
                    Throw New Exception(String.Format(ag.ec(1335848930), ag.ec(1335821308)))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335821326), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function


    End Class
End Namespace
