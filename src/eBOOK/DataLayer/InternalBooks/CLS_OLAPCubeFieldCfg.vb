' Reads and writes OLAP cube field configuration records that are stored as a book, converting
' between table rows and CLS_OLAPCubeFieldsCfgInfo entities. The lookups (GetEntityObject by Id
' and FindBy) resolve the header table through GetHeaderTableName, run a query with
' SQLDisconectedSchema against SystemConnectionString, and pass each row to the DataRow overload
' of GetEntityObject. Insert and Update instead build a list of CLS_FieldValues pairs from the
' entity and give it to InsertinBook or UpdateinBook. Every method is Shared and keeps no state,
' and every catch block writes a message to the console before throwing again.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports _eBookEntity = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
'''<summary>
''' Represente campos del libro 
''' </summary>
''' <remarks></remarks>
Namespace eBOOK.DataLayer.InternalBooks
''' <summary>
''' Shared-only helper: nothing is held between calls, so each method depends only on its arguments
''' and the book's current table.
''' </summary>
Public Class CLS_OLAPCubeFieldCfg
    'Implementa las propiedades directamente del Libro de usuario no genericas del generador de libros
    Public Const BookName As String = "eOLAPCubeField_Sist"
#Region "Shared"
    ''' <summary>
    ''' Returns Nothing when no header table name is found or no row matches; if several rows come
    ''' back, only the first is mapped.
    ''' </summary>
    Public Shared Function GetEntityObject(ByVal Id As Int64) As _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo
        ' Sets Nothing as the result for the paths that leave the Try without reaching Return.
        GetEntityObject = Nothing
        Try
            Dim TableName As String = GetHeaderTableName(Global.ag.ec(1335745701))
            If Not String.IsNullOrEmpty(TableName) Then
                Dim tbl As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format(Global.ag.ec(1335709062), TableName, Global.ag.ec(1335849447), Id), SystemConnectionString)
                If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then
                    Return GetEntityObject(tbl.Rows(0))
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format(Global.ag.ec(1335745675), ex.Message))
            Throw ex
        End Try
    End Function
    'Cargar objeto de negocio desde un DataRow devuelto por un SQL 
    Public Shared Function GetEntityObject(ByVal Row As DataRow) As _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo
        Try
            Dim _Field As New _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo
            If Not Row Is Nothing Then
                With _Field
                    If Not IsDBNull(Row(Global.ag.ec(1335849447))) Then .Id = Row(Global.ag.ec(1335849447))
                    .Caption = Row(Global.ag.ec(1335745755)).ToString.Trim
                    .FieldName = Row(Global.ag.ec(1335787612)).ToString.Trim
                    If Not IsDBNull(Row(Global.ag.ec(1335768217))) Then .Width = Row(Global.ag.ec(1335768217))
                    If Not IsDBNull(Row(Global.ag.ec(1335745741))) Then .OLAPCubeId = Row(Global.ag.ec(1335745741))
                    .formatString = Row(Global.ag.ec(1335746364)).ToString.Trim
                    If Not IsDBNull(Row(Global.ag.ec(1335746345))) Then .formatType = Row(Global.ag.ec(1335746345))
                    If Not IsDBNull(Row(Global.ag.ec(1335746328))) Then .area = Row(Global.ag.ec(1335746328))
                End With
            Else
                ' A Nothing row is rejected instead of returning an empty entity; the catch below
                ' logs it and throws it again.
                Throw New Exception(Global.ag.ec(1335840413))
            End If
            Return _Field
        Catch ex As Exception
            Console.WriteLine(String.Format(Global.ag.ec(1335745675), ex.Message))
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Id is not sent, unlike in Update. A Nothing argument fails at the first member access inside
    ''' With, and that error is wrapped like any other. Callers get a plain Exception that keeps
    ''' only the formatted message, not the original type.
    ''' </summary>
    Public Shared Function Insert(ByVal FieldCfgInfo As _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo) As Int32
        Try
            Dim _FieldValues As New List(Of CLS_FieldValues)
            With FieldCfgInfo
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335745755), .Caption, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335787612), .FieldName, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335745741), .OLAPCubeId, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335768217), .Width, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746364), .formatString, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746345), .formatType, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746328), .area, FieldType.Numero))
            End With
            Return InsertinBook(Global.ag.ec(1335745701), _FieldValues, Nothing)
        Catch ex As Exception
            Dim Mensaje As String = String.Format(Global.ag.ec(1335746317), ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function
    ''' <summary>
    ''' Id is sent both in the value list and as the separate key argument to UpdateinBook, so it
    ''' must already hold the record's key.
    ''' </summary>
    Public Shared Function Update(ByVal FieldCfgInfo As _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo) As Int64
        Try
            Dim _FieldValues As New List(Of CLS_FieldValues)
            With FieldCfgInfo
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335849447), .Id, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335745755), .Caption, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335787612), .FieldName, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335745741), .OLAPCubeId, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335768217), .Width, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746364), .formatString, FieldType.Texto))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746345), .formatType, FieldType.Numero))
                _FieldValues.Add(New CLS_FieldValues(Global.ag.ec(1335746328), .area, FieldType.Numero))
                Return UpdateinBook(Global.ag.ec(1335745701), _FieldValues, Nothing, .Id)
            End With
        Catch ex As Exception
            Dim Mensaje As String = String.Format(Global.ag.ec(1335746389), ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function
    ''' <summary>
    ''' Query by example: a property joins the filter only when it differs from a freshly built
    ''' entity. Only Caption, FieldName, Id, OLAPCubeId and Width can filter; formatString,
    ''' formatType and area are ignored.
    ''' </summary>
    Public Shared Function FindBy(ByVal FieldCfgInfo As _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo) As List(Of _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo)
        Try
            If Not FieldCfgInfo Is Nothing Then
                Dim TableName As String = GetHeaderTableName(Global.ag.ec(1335745701))
                If Not String.IsNullOrEmpty(TableName) Then
                    ' DefaultItem gives the baseline; Caption and FieldName must be non-Nothing on
                    ' both objects, because Trim is called on them.
                    Dim DefaultItem As New _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo,
                        Condicion As New StringBuilder
                    With FieldCfgInfo
                        ' Text is compared after Trim and ToUpper, so a caption that differs from
                        ' the default only in case or surrounding spaces adds no clause.
                        If .Caption.Trim.ToUpper <> DefaultItem.Caption.Trim.ToUpper Then
                            ' The separator is added only when Condicion already has text, so the
                            ' first clause has no leading separator.
                            If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                            ' Text values go through sqlEscape before being formatted in; the
                            ' numeric clauses below insert the number directly.
                            Condicion.Append(String.Format(Global.ag.ec(1335844210), Global.ag.ec(1335745755), sqlEscape(.Caption)))
                        End If
                        If .FieldName.Trim.ToUpper <> DefaultItem.FieldName.Trim.ToUpper Then
                            If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                            Condicion.Append(String.Format(Global.ag.ec(1335844210), Global.ag.ec(1335787612), sqlEscape(.FieldName)))
                        End If
                        If .Id <> DefaultItem.Id Then
                            If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                            Condicion.Append(String.Format(Global.ag.ec(1335842507), Global.ag.ec(1335849447), .Id))
                        End If
                        If .OLAPCubeId <> DefaultItem.OLAPCubeId Then
                            If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                            Condicion.Append(String.Format(Global.ag.ec(1335842507), Global.ag.ec(1335745741), .OLAPCubeId))
                        End If
                        If .Width <> DefaultItem.Width Then
                            If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                            Condicion.Append(String.Format(Global.ag.ec(1335842507), Global.ag.ec(1335768217), .Width))
                        End If
                    End With
                    ' A final clause on the Id key is always added, so Condicion is never empty.
                    ' For example, with only OLAPCubeId = 7 set, it holds the OLAPCubeId clause
                    ' for 7, one separator, then this clause.
                    If Condicion.ToString.Trim <> String.Empty Then Condicion.Append(Global.ag.ec(1335842519))
                    Condicion.Append(String.Format(Global.ag.ec(1335695356), Global.ag.ec(1335849447)))
                    Dim tbl As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format(Global.ag.ec(1335838225), TableName, Condicion.ToString), SystemConnectionString)
                    ' An empty result skips the list and reaches the Return Nothing at the end, so
                    ' callers must check for Nothing, not for an empty list.
                    If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then
                        Dim _ListInfo As New List(Of _eBookEntity.InternalBooks.CLS_OLAPCubeFieldsCfgInfo)
                        For Each ItemRow As DataRow In tbl.Rows
                            _ListInfo.Add(GetEntityObject(ItemRow))
                        Next
                        Return _ListInfo
                    End If
                Else
                    ' These throws are inside the Try, so the catch below formats their message
                    ' into its own template before throwing again.
                    Throw New Exception(String.Format(Global.ag.ec(1335823589), Global.ag.ec(1335745701)))
                End If
            Else
                Throw New Exception(Global.ag.ec(1335695831))
            End If
        Catch ex As Exception
            Dim Mensaje As String = String.Format(Global.ag.ec(1335746467), ex.Message)
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
        ' Reached only when the query ran but returned no rows; every other path either returns a
        ' list or throws.
        Return Nothing
    End Function
#End Region
End Class
End Namespace
