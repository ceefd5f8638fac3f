' Stand-in for the Oracle client Oracle.ManagedDataAccess (not the real one): a connection is the SQLite
' file <service name>.sqlite in the temp folder, named by the service in DATA SOURCE=proto://host:port/service;
' the user's schema is that same file, as an Oracle user owns its schema.
Namespace Oracle.ManagedDataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Friend Sqlite As Mono.Data.Sqlite.SqliteConnection
        Private ReadOnly ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Public Sub Open()
            Dim Settings As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim Service As String = CStr(Settings("DATA SOURCE")).Split("/"c).Last()
            Dim FileName As String = Path.Combine(Path.GetTempPath(), Service & ".sqlite")
            Sqlite = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & FileName)
            Sqlite.Open()
            Using Attach As New Mono.Data.Sqlite.SqliteCommand("ATTACH DATABASE @File AS """ & CStr(Settings("USER ID")).Replace("""", """""") & """", Sqlite)
                Attach.Parameters.AddWithValue("@File", FileName)
                Attach.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

    Public Class OracleDataAdapter

        Private ReadOnly SelectCommandText As String
        Private ReadOnly Connection As OracleConnection

        Public Sub New(ByVal SelectCommandText As String, ByVal Connection As OracleConnection)
            Me.SelectCommandText = SelectCommandText
            Me.Connection = Connection
        End Sub

        Public Function Fill(ByVal DataSet As DataSet, ByVal SrcTable As String) As Integer
            Using Command As New Mono.Data.Sqlite.SqliteCommand(SelectCommandText, Connection.Sqlite), Adapter As New Mono.Data.Sqlite.SqliteDataAdapter(Command)
                Return Adapter.Fill(DataSet, SrcTable)
            End Using
        End Function

    End Class

End Namespace
