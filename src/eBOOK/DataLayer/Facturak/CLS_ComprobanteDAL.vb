' Looks up receipt records by UUID across every book listed by a descriptor query, and reads
' related-document rows for an operation. Each UUID lookup first fetches descriptor rows, builds
' one SELECT per non-blank BookName from a format template, joins them with UNION ALL, and runs
' the combined text as a single query, keeping only the first row returned. All queries use
' ConnectionString, which the constructor fills from the global configuration when it is present.
' Failures in the UUID lookups are written to the console and rethrown with a formatted message.
Imports System.Data
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.Facturak
Public Class CLS_ComprobanteDAL

#Region " Properties "

    ''' <summary>
    ''' Stays Nothing when the global configuration is absent or its system connection string is
    ''' empty, so callers must set it before querying.
    ''' </summary>
    Public Property ConnectionString As String

#End Region

#Region " CTors "

    Public Sub New()
        If [GLOBAL].CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns the trimmed Folio of the first row returned, or Nothing when there are no
    ''' descriptors, no named books or no matching rows.
    ''' </summary>
    Public Function GetFolioxUUID(UUID As String) As String
        Dim folio As String = Nothing
        Try
            If Not String.IsNullOrEmpty(UUID) Then
                Dim dtDescriptors As DataTable = SqlHelper.ExecuteDatatable(ConnectorStringSql.GetComprobantesDescriptors, ConnectionString)
                Dim strSqlBuilder As New StringBuilder
                If dtDescriptors IsNot Nothing AndAlso dtDescriptors.Rows.Count > 0 Then
                    For Each r As DataRow In dtDescriptors.Rows
                        'BookNames
                        If Not String.IsNullOrEmpty(r.Item("BookName").ToString) Then
                            ' The separator is added only once text exists, so the first part has
                            ' none; for BookNames "A", "" and "B" the result is two SELECT parts
                            ' with one UNION ALL between them.
                            If Not String.IsNullOrEmpty(strSqlBuilder.ToString.Trim) Then strSqlBuilder.AppendLine(" UNION ALL ")
                            ' Single quotes in the UUID are doubled so the value stays inside the
                            ' quoted literal of the template.
                            strSqlBuilder.AppendLine(String.Format(ConnectorStringSql.GetFolioxUUID_Format, RalriRa.Folio, r.Item("BookName").ToString.Trim, RalriRa.UUID, UUID.Replace("'", "''")))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(strSqlBuilder.ToString.Trim) Then
                    Dim result As DataTable = SqlHelper.ExecuteDatatable(strSqlBuilder.ToString, ConnectionString, 600)
                    If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                        folio = result.Rows(0).Item(RalriRa.Folio).ToString.Trim
                    End If
                End If
            Else
                ' This exception is caught by the handler below, so the caller receives it wrapped
                ' in the GETCODE_ERROR_MSG format like any other failure.
                Throw New Exception("El UUID es invalido. Verifique.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(ConnectorStringSql.GETCODE_ERROR_MSG, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return folio
    End Function

    ''' <summary>
    ''' Builds the same UNION ALL query as GetFolioxUUID, but with the GetComprobanteByUUID
    ''' template, and returns the whole first DataRow, which still belongs to its DataTable.
    ''' </summary>
    Public Function GetComprobanteByUUID(UUID As String) As DataRow
        Dim result As DataRow = Nothing
        Try
            If Not String.IsNullOrEmpty(UUID) Then
                Dim dtDescriptors As DataTable = SqlHelper.ExecuteDatatable(ConnectorStringSql.GetComprobantesDescriptors, ConnectionString)
                Dim strSqlBuilder As New StringBuilder
                If dtDescriptors IsNot Nothing AndAlso dtDescriptors.Rows.Count > 0 Then
                    For Each r As DataRow In dtDescriptors.Rows
                        'BookNames
                        If Not String.IsNullOrEmpty(r.Item("BookName").ToString) Then
                            If Not String.IsNullOrEmpty(strSqlBuilder.ToString.Trim) Then strSqlBuilder.AppendLine(" UNION ALL ")
                            strSqlBuilder.AppendLine(String.Format(ConnectorStringSql.GetComprobanteByUUID_Format, r.Item("BookName").ToString.Trim, UUID.Replace("'", "''")))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(strSqlBuilder.ToString.Trim) Then
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSqlBuilder.ToString, ConnectionString, 600)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        result = dt.Rows(0)
                    End If
                End If
            Else
                Throw New Exception("El UUID es invalido. Verifique.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(ConnectorStringSql.GETCODE_ERROR_MSG, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Resolves the header table of the electronic-invoice book through CLS_MAESTRA, then fills the
    ''' relation template with that table and both ids; the ids are integers, so they are not
    ''' quote-escaped.
    ''' </summary>
    Public Function GetDocumentosRelacionTable(OperationBookId As Integer, OperationId As Integer) As DataTable
        Try
            Dim headertable = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(RalriRa.Core.RalriRaCore_FacturasElectronicasBooks.BookName)
            Return SqlHelper.ExecuteDatatable(String.Format(ConnectorStringSql.GetDocumentosRelacionTable_Format, headertable, OperationBookId.ToString, OperationId.ToString), Me.ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
End Namespace
