' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): SqlHelper runs SQL through System.Data.SqlClient.
Namespace LORVAVEX.PROCNASA.DataAccess

    Public Module SqlHelper

        ' SQL Server reads yyyyMMdd as a date whatever its language and DATEFORMAT.
        Public Const DateFormat As String = "yyyyMMdd HH:mm:ss"

        ' Nothing unless a caller sets it. While set, the calls by connection string join one open
        ' connection and transaction per connection string; whoever set it commits and closes them.
        Public CHKConnections As Dictionary(Of String, Tuple(Of SqlConnection, SqlTransaction))

        Public Function GetCHKConnections(ByVal ConnectionString As String) As Tuple(Of SqlConnection, SqlTransaction)
            Dim Pair As Tuple(Of SqlConnection, SqlTransaction) = Nothing
            If Not CHKConnections.TryGetValue(ConnectionString, Pair) Then
                Dim Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Pair = Tuple.Create(Connection, Connection.BeginTransaction(IsolationLevel.ReadCommitted))
                CHKConnections.Add(ConnectionString, Pair)
            End If
            Return Pair
        End Function

        Public Function BuildSQLConnectionString(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As String
            Return New SqlConnectionStringBuilder With {.DataSource = Server, .UserID = User, .Password = Password, .InitialCatalog = Database}.ConnectionString
        End Function

        Public Function VerifyDatabaseConnection(ByVal ConnectionString As String) As Boolean
            Try
                Using Connection As New SqlConnection(ConnectionString)
                    Connection.Open()
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function ExecuteDatatable(ByVal CommandText As String, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30) As DataTable
            Return Run(CommandText, ConnectionString, CommandTimeout, AddressOf Fill)
        End Function

        Public Function ExecuteDatatable(ByVal CommandText As String, ByVal Connection As SqlConnection, ByVal Transaction As SqlTransaction) As DataTable
            Return Run(CommandText, Connection, Transaction, 30, AddressOf Fill)
        End Function

        Public Function ExecuteNonQuery(ByVal CommandText As String, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30) As Integer
            Return Run(CommandText, ConnectionString, CommandTimeout, Function(Command) Command.ExecuteNonQuery())
        End Function

        Public Function ExecuteNonQuery(ByVal CommandText As String, ByVal Connection As SqlConnection, ByVal Transaction As SqlTransaction, Optional ByVal CommandTimeout As Integer = 30) As Integer
            Return Run(CommandText, Connection, Transaction, CommandTimeout, Function(Command) Command.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar(ByVal CommandText As String, ByVal ConnectionString As String, Optional ByVal CommandTimeout As Integer = 30) As Object
            Return Run(CommandText, ConnectionString, CommandTimeout, Function(Command) Command.ExecuteScalar())
        End Function

        Public Function ExecuteScalar(ByVal CommandText As String, ByVal Connection As SqlConnection, ByVal Transaction As SqlTransaction, Optional ByVal CommandTimeout As Integer = 30) As Object
            Return Run(CommandText, Connection, Transaction, CommandTimeout, Function(Command) Command.ExecuteScalar())
        End Function

        ' The caller's command, with its parameters, run on a connection for ConnectionString.
        Public Function ExecuteScalar(ByVal Command As SqlCommand, ByVal ConnectionString As String) As Object
            Return Run(Command, ConnectionString, Function(Target) Target.ExecuteScalar())
        End Function

        Public Function ExecuteDatatable(ByVal Command As SqlCommand, ByVal ConnectionString As String) As DataTable
            Return Run(Command, ConnectionString, AddressOf Fill)
        End Function

        Public Sub DropProcedure(ByVal Name As String)
            ExecuteNonQuery("DROP PROCEDURE IF EXISTS " & QuoteName(Name), [GLOBAL].CONFIG.SystemConnectionString)
        End Sub

        ' Both run the statement on the system database and return it.
        Public Function DropView(ByVal Name As String) As String
            Dim Sql As String = "DROP VIEW IF EXISTS " & QuoteName(Name)
            ExecuteNonQuery(Sql, [GLOBAL].CONFIG.SystemConnectionString)
            Return Sql
        End Function

        Public Function CreateView(ByVal Name As String, ByVal SelectStatement As String) As String
            Dim Sql As String = "CREATE VIEW " & QuoteName(Name) & " AS " & SelectStatement
            ExecuteNonQuery(Sql, [GLOBAL].CONFIG.SystemConnectionString)
            Return Sql
        End Function

        Private Function QuoteName(ByVal Name As String) As String
            Return "[" & Name.Replace("]", "]]") & "]"
        End Function

        Private Function Fill(ByVal Command As SqlCommand) As DataTable
            Dim Table As New DataTable
            Using Adapter As New SqlDataAdapter(Command)
                Adapter.Fill(Table)
            End Using
            Return Table
        End Function

        Private Function Run(Of T)(ByVal CommandText As String, ByVal ConnectionString As String, ByVal CommandTimeout As Integer, ByVal Work As Func(Of SqlCommand, T)) As T
            Using Command As New SqlCommand(CommandText) With {.CommandTimeout = CommandTimeout}
                Return Run(Command, ConnectionString, Work)
            End Using
        End Function

        Private Function Run(Of T)(ByVal Command As SqlCommand, ByVal ConnectionString As String, ByVal Work As Func(Of SqlCommand, T)) As T
            If CHKConnections IsNot Nothing Then
                Dim Pair = GetCHKConnections(ConnectionString)
                Command.Connection = Pair.Item1
                Command.Transaction = Pair.Item2
                Return Work(Command)
            End If
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Command.Connection = Connection
                Return Work(Command)
            End Using
        End Function

        Private Function Run(Of T)(ByVal CommandText As String, ByVal Connection As SqlConnection, ByVal Transaction As SqlTransaction, ByVal CommandTimeout As Integer, ByVal Work As Func(Of SqlCommand, T)) As T
            Using Command As New SqlCommand(CommandText, Connection, Transaction) With {.CommandTimeout = CommandTimeout}
                Return Work(Command)
            End Using
        End Function

    End Module

End Namespace
