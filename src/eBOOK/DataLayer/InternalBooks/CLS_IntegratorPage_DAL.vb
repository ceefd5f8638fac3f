Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' The pages of an integrator configuration: rows of the book eIntegratorPage by the
    ''' configuration's key (CLAVE_INTEGRADOR).
    ''' </summary>
    Public Class CLS_IntegratorPage_DAL
        Public Const BookName As String = "eIntegratorPage"
        ''' <summary>
        ''' Must be set before GetPages. It goes both to CLS_MAESTRA and to the query's connection.
        ''' </summary>
        Public Property ConnectionString As String

        Public Function GetPages(ConfigurationKey As String) As DataTable
            Return RowsOf(BookName, ConfigurationKey, ConnectionString)
        End Function

        ''' <summary>
        ''' Shared by the page and subset classes. CLS_MAESTRA maps the book name to its header
        ''' table, and a blank name stops with ErrorLoadingHeaderTable before any query runs.
        ''' </summary>
        Friend Shared Function RowsOf(Book As String, ConfigurationKey As String, ConnectionString As String) As DataTable
            Dim HeaderTable As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(Book)
            If String.IsNullOrWhiteSpace(HeaderTable) Then Throw New Exception(String.Format(ErrorLoadingHeaderTable, Book))
            ' The table name is bracketed in the text because SQL Server cannot take it as a
            ' parameter. FieldDataClass is the key column CLAVE_INTEGRADOR.
            Using Command As New SqlClient.SqlCommand(String.Format("SELECT * FROM [{0}] WHERE {1} = @Key", HeaderTable, FieldDataClass))
                ' A Nothing key becomes an empty string, so it matches rows whose key is empty
                ' instead of failing.
                Command.Parameters.AddWithValue("@Key", If(ConfigurationKey, String.Empty))
                Using Connection As New SqlClient.SqlConnection(ConnectionString), Adapter As New SqlClient.SqlDataAdapter(Command)
                    Command.Connection = Connection
                    Dim Rows As New DataTable
                    ' Fill opens and closes the connection itself, so no explicit Open is needed.
                    Adapter.Fill(Rows)
                    Return Rows
                End Using
            End Using
        End Function
    End Class

End Namespace
