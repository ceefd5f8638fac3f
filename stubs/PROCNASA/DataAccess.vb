' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): a transaction object and a data adapter holder.
Namespace LORVAVEX.PROCNASA.DataAccess

    ''' <summary>One open connection and one ReadCommitted transaction on it, finished by CommitTransaction or RollBackTransaction.</summary>
    Public Class CLS_SqlCommandWithTransaction

        Public ReadOnly Property Connection As SqlConnection
        Public ReadOnly Property Transaction As SqlTransaction

        Public Sub New(ByVal ConnectionString As String)
            Connection = New SqlConnection(ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        End Sub

        Public Function ExecuteDatable(ByVal CommandText As String) As DataTable
            Return SqlHelper.ExecuteDatatable(CommandText, Connection, Transaction)
        End Function

        Public Function ExecuteNonQuery(ByVal CommandText As String) As Integer
            Return SqlHelper.ExecuteNonQuery(CommandText, Connection, Transaction)
        End Function

        Public Function ExecuteScalar(ByVal CommandText As String) As Object
            Return SqlHelper.ExecuteScalar(CommandText, Connection, Transaction)
        End Function

        Public Sub CommitTransaction()
            Transaction.Commit()
            Connection.Close()
        End Sub

        Public Sub RollBackTransaction()
            Transaction.Rollback()
            Connection.Close()
        End Sub

    End Class

    ''' <summary>A SqlDataAdapter for one single-table SELECT, with the insert command generated from it.</summary>
    Public Class CLS_DATA

        Private ReadOnly ConnectionString As String

        Public Property DataAdapter As SqlDataAdapter

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ' The command builder stays attached and makes the update and delete commands when Update needs them.
        Public Sub SetDataAdapter_(ByVal SelectCommandText As String)
            DataAdapter = New SqlDataAdapter(SelectCommandText, ConnectionString)
            DataAdapter.InsertCommand = New SqlCommandBuilder(DataAdapter).GetInsertCommand(True)
        End Sub

    End Class

    Public Interface IMINETRA_DATA
    End Interface

End Namespace
