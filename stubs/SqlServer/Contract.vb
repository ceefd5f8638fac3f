' Stand-in for Microsoft SQL Server (not the real product): the types that the TDS front end
' (Tds*.vb, Server.vb) and the T-SQL engine (Engine*.vb) share.
Namespace SqlServerStandIn

    ''' <summary>A column of a result set, typed as SQL Server types it ("int", "nvarchar(50)", "decimal(18,2)" …).</summary>
    Public Class ResultColumn
        Public Name As String
        Public SqlType As String
        Public Nullable As Boolean = True
        ''' <summary>Browse mode (SET NO_BROWSETABLE ON, SqlClient's KeyInfo): where a column comes from; Nothing for an expression.</summary>
        Public BaseTable As String
        Public BaseColumn As String
        Public IsKey As Boolean
        Public IsIdentity As Boolean
    End Class

    ''' <summary>A parameter of an RPC call (sp_executesql or a stored procedure by name).</summary>
    Public Class SqlParam
        Public Name As String          ' with its @, or "" for a positional one
        Public SqlType As String       ' as declared by the client, e.g. "nvarchar(4000)"
        Public Value As Object         ' .NET value; DBNull.Value for NULL
        Public IsOutput As Boolean
    End Class

    ''' <summary>Where the engine writes what a batch returns, in order.</summary>
    Public Interface IResultSink
        Sub ResultSet(columns As IList(Of ResultColumn), rows As IEnumerable(Of Object()))
        ''' <summary>End of one statement: rowCount is Nothing when the statement counts no rows.</summary>
        Sub StatementDone(rowCount As Long?)
        Sub Message(text As String)
    End Interface

    ''' <summary>An error as SQL Server raises it; the front end sends it as an ERROR token.</summary>
    Public Class SqlServerError
        Inherits Exception
        Public ReadOnly Number As Integer
        Public ReadOnly State As Byte
        Public ReadOnly Severity As Byte
        Public Sub New(number As Integer, message As String, Optional severity As Byte = 16, Optional state As Byte = 1)
            MyBase.New(message)
            Me.Number = number : Me.Severity = severity : Me.State = state
        End Sub
    End Class

    ''' <summary>What the engine must offer the front end. One Session per client connection.</summary>
    Public Interface ISqlEngine
        ''' <summary>Opens a session on a database (Nothing or "" = master); raises 4060 when it doesn't exist.</summary>
        Function OpenSession(database As String) As ISqlSession
    End Interface

    Public Interface ISqlSession
        Inherits IDisposable
        ''' <summary>The current database (after USE); the front end sends ENVCHANGE when it changes.</summary>
        ReadOnly Property Database As String
        ReadOnly Property InTransaction As Boolean
        ''' <summary>Runs a batch: SQL text, with parameters for sp_executesql (empty list for a plain batch).</summary>
        Sub Execute(sql As String, parameters As IList(Of SqlParam), sink As IResultSink)
        ''' <summary>Runs a stored procedure by name; sets the Value of output parameters; returns its RETURN value.</summary>
        Function ExecuteProcedure(name As String, parameters As IList(Of SqlParam), sink As IResultSink) As Integer
        Sub BeginTransaction()
        Sub CommitTransaction()
        Sub RollbackTransaction()
    End Interface

End Namespace
