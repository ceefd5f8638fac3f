Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Resolves books against the database of ConnectionString instead of the system one.
    ''' </summary>
    Public Class CLS_MAESTRA

        ''' <summary>
        ''' When this is Nothing or empty, the lookups below fall back to the system connection
        ''' string in Functions.
        ''' </summary>
        Public Property ConnectionString As String

        Public Function GetHeaderTableName(ByVal Book As Object) As String
            Return Functions.GetHeaderTableName(Book, ConnectionString)
        End Function

        Public Function GetDetailTableName(ByVal Book As Object) As String
            Return Functions.GetDetailTableName(Book, ConnectionString)
        End Function

        ''' <summary>
        ''' This overload ignores ConnectionString: the lookup runs on the transaction's own
        ''' connection and transaction.
        ''' </summary>
        Public Function GetHeaderTableName(ByVal Book As Object, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As String
            Return Functions.GetHeaderTableName(Book, Transaction)
        End Function

    End Class

End Namespace
