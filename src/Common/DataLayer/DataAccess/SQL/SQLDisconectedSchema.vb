Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Namespace Common.DataLayer.DataAccess.SQL
''' <summary>
''' Runs SQL text and stored procedures against SQL Server and returns the results detached from the
''' connection. Reader output is copied into new DataTables, and each public method opens its own
''' connection for the call.
''' </summary>
Public Class SQLDisconectedSchema
    ''' <summary>
    ''' Copies the full result of SelectStatement into a new DataTable. A statement or connection
    ''' string that is Nothing or only whitespace is rejected. Every failure, including that
    ''' rejection, reaches the caller as a plain Exception whose message is ErrorSearchingData
    ''' followed by the inner message.
    ''' </summary>
    Public Shared Function ExecuteDatatable(ByVal SelectStatement As String, ByVal ConnectionString As String) As DataTable


        Try

            If SelectStatement IsNot Nothing AndAlso SelectStatement.Trim() <> String.Empty AndAlso
             ConnectionString IsNot Nothing AndAlso ConnectionString.Trim <> String.Empty Then

                Using objConn As New SqlConnection(ConnectionString)

                    objConn.Open()

                    Dim objCommand As New SqlCommand(SelectStatement, objConn)
                    Dim DataReader As SqlDataReader = objCommand.ExecuteReader()

                    Dim dtSchema As DataTable = DataReader.GetSchemaTable()
                    Dim objTable As DataTable
                    Dim objNewRow As DataRow

                    ' A statement that produces no result set, such as a plain UPDATE, gives no
                    ' schema rows. It ends with this exception rather than with an empty table.
                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then

                        objTable = New DataTable()

                        For Each drow As DataRow In dtSchema.Rows
                            ' Each schema row describes one result column, and its ColumnName and
                            ' DataType rebuild the matching DataColumn. For example, a DataType of
                            ' System.Int32 is turned back into that Type from its name. Two result
                            ' columns with the same name make Columns.Add throw.
                            objTable.Columns.Add(drow.Item("ColumnName").ToString(), System.Type.GetType(drow.Item("DataType").ToString()))

                        Next

                    Else
                        Throw New Exception("Problema al obtener el esquema de la tabla")

                    End If

                    Do While DataReader.Read()
                        objNewRow = objTable.NewRow

                        ' The array is sized to the column count, so GetValues fills it in ordinal
                        ' order and ItemArray maps value i to column i. DBNull values pass through
                        ' unchanged.
                        Dim FieldValues(objTable.Columns.Count - 1) As Object

                        DataReader.GetValues(FieldValues)

                        objNewRow.ItemArray = FieldValues

                        objTable.Rows.Add(objNewRow)
                    Loop

                    ' Every row has already been copied by this point, so the returned table stays
                    ' usable after the connection closes.
                    DataReader.Close()
                    objConn.Close()
                    objConn.Dispose()

                    Return objTable
                End Using
            Else
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If
        Catch ex As Exception
            ' Callers receive only this message text, because the original exception is not
            ' attached as InnerException.
            Dim msgException = SQLErrorMessages.ErrorSearchingData & ex.Message
            Console.WriteLine(msgException)
            Throw New System.Exception(msgException)
        End Try

    End Function

    ''' <summary>
    ''' Does the same copy as the two-argument overload and also reports progress through the ByRef
    ''' arguments. ProgressMaximum comes from a separate COUNT(*) query run first on the same
    ''' connection. ProgressValue counts copied rows and is capped at that maximum.
    ''' </summary>
    Public Shared Function ExecuteDatatable(ByVal SelectStatement As String, ByVal ConnectionString As String,
                                           ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable

        Try

            If SelectStatement IsNot Nothing AndAlso SelectStatement.Trim() <> String.Empty AndAlso
             ConnectionString IsNot Nothing AndAlso ConnectionString.Trim <> String.Empty Then

                Using objConn As New SqlConnection(ConnectionString)

                    objConn.Open()
                    Dim objCommand As SqlCommand
                    Try
                        ' The count query reuses the text from the first FROM onward. For example,
                        ' "SELECT Id, Name FROM Clients WHERE Active = 1" gives InStr 17 and
                        ' becomes "Select COUNT(*) FROM Clients WHERE Active = 1". ToUpper makes
                        ' the search case-insensitive, and it takes the first occurrence anywhere
                        ' in the text.
                        objCommand = New SqlCommand("Select COUNT(*) " & Mid(SelectStatement.Trim, InStr(SelectStatement.Trim.ToUpper(), "FROM")), objConn)
                        ProgressMaximum = CInt(objCommand.ExecuteScalar())
                    Catch exCount As SqlException
                        ProgressMaximum = 0
                    Catch exCount As ArgumentException
                        ProgressMaximum = 0
                    End Try
                    ProgressValue = 0

                    objCommand = New SqlCommand(SelectStatement, objConn)
                    Dim DataReader As SqlDataReader = objCommand.ExecuteReader()

                    ' Schema handling and row copying work exactly as in the two-argument
                    ' overload.
                    Dim dtSchema As DataTable = DataReader.GetSchemaTable()
                    Dim objTable As DataTable
                    Dim objNewRow As DataRow

                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then

                        objTable = New DataTable()

                        For Each drow As DataRow In dtSchema.Rows
                            objTable.Columns.Add(drow.Item("ColumnName").ToString(), System.Type.GetType(drow.Item("DataType").ToString()))

                        Next

                    Else
                        Throw New Exception("Problema al obtener el esquema de la tabla")

                    End If


                    Do While DataReader.Read()

                        objNewRow = objTable.NewRow
                        Dim FieldValues(objTable.Columns.Count - 1) As Object

                        DataReader.GetValues(FieldValues)

                        objNewRow.ItemArray = FieldValues

                        objTable.Rows.Add(objNewRow)

                        ' With ProgressMaximum at 0 the value stays 0. With a maximum of 50 and 60
                        ' rows read, it stops at 50.
                        If ProgressValue < ProgressMaximum Then
                            ProgressValue += 1
                        End If
                    Loop

                    DataReader.Close()
                    objConn.Close()
                    objConn.Dispose()

                    Return objTable
                End Using
            Else
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If
        Catch ex As Exception
            Dim msgException = SQLErrorMessages.ErrorSearchingData & ex.Message
            Console.WriteLine(msgException)
            Throw New System.Exception(msgException)
        End Try

    End Function

    ''' <summary>
    ''' Uses a command timeout of 30 seconds.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal Query As String, ByVal Connectionstring As String) As Object

        Return ExecuteScalar(Query, Connectionstring, 30)

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows. The
    ''' check uses IsNullOrEmpty, so a whitespace-only query is not rejected here, unlike in
    ''' ExecuteDatatable.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal Query As String, ByVal Connectionstring As String, ByVal CommandTimeout As Integer) As Object

        Dim Connection As SqlConnection = Nothing

        Try

            If (Not String.IsNullOrEmpty(Query)) AndAlso (Not String.IsNullOrEmpty(Connectionstring)) Then

                Connection = New SqlConnection(Connectionstring)

                Connection.Open()

                Using Command As New SqlCommand(Query)
                    Command.Connection = Connection
                    Command.CommandTimeout = CommandTimeout

                    Return Command.ExecuteScalar()
                End Using

            Else
                ' This ArgumentException is also caught below and comes out wrapped like any other
                ' failure.
                Throw New ArgumentException(SQLErrorMessages.InvalidQuery)
            End If

        Catch ex As Exception
            ' ScalarQueryError is formatted with two arguments: the query text and the inner
            ' message.
            Dim msgException As String = String.Format(SQLErrorMessages.ScalarQueryError, Query, ex.Message)

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        Finally
            ' Runs after the return value is computed as well as after failures. It closes the
            ' connection only when it was created and is still open.
            If (Connection IsNot Nothing) AndAlso (Connection.State = ConnectionState.Open) Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs a statement for its effect and returns the affected row count for INSERT, UPDATE and
    ''' DELETE, or -1 for statements that report no count. The command keeps the SqlCommand default
    ''' timeout of 30 seconds.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal Query As String, ByVal Connectionstring As String) As Integer

        Dim Connection As SqlConnection = Nothing

        Try

            If (Not String.IsNullOrEmpty(Query)) AndAlso (Not String.IsNullOrEmpty(Connectionstring)) Then

                Connection = New SqlConnection(Connectionstring)

                Connection.Open()

                Using Command As New SqlCommand(Query)
                    Command.Connection = Connection
                    Return Command.ExecuteNonQuery()
                End Using
            Else
                Throw New ArgumentException(SQLErrorMessages.InvalidQuery)
            End If

        Catch ex As Exception
            ' NonQueryError receives only the inner message, not the query text.
            Dim msgException As String = String.Format(SQLErrorMessages.NonQueryError, ex.Message)

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        Finally
            If (Connection IsNot Nothing) AndAlso (Connection.State = ConnectionState.Open) Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same as the two-argument overload, except that Timeout sets CommandTimeout in seconds. A
    ''' value of 0 means no limit, and a negative value fails and is wrapped like any other error.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal Query As String, ByVal Connectionstring As String, ByVal Timeout As Integer) As Integer

        Dim Connection As SqlConnection = Nothing

        Try

            If (Not String.IsNullOrEmpty(Query)) AndAlso (Not String.IsNullOrEmpty(Connectionstring)) Then

                Connection = New SqlConnection(Connectionstring)

                Connection.Open()

                Using Command As New SqlCommand(Query)
                    Command.Connection = Connection
                    Command.CommandTimeout = Timeout
                    Return Command.ExecuteNonQuery()
                End Using
            Else
                Throw New ArgumentException(SQLErrorMessages.InvalidQuery)
            End If

        Catch ex As Exception
            Dim msgException As String = String.Format(SQLErrorMessages.NonQueryError, ex.Message)

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        Finally
            If (Connection IsNot Nothing) AndAlso (Connection.State = ConnectionState.Open) Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs a procedure that takes no parameters by passing Nothing as the parameter table.
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(ByVal SPName As String, ByVal ConnectionString As String) As DataTable

        Return GetTableFromStoredProcedure(SPName, Nothing, ConnectionString)

    End Function

    ''' <summary>
    ''' Obtiene un objeto data table apartir de una stored procedure
    ''' </summary>
    ''' <param name="SPName">Nombre del Stored Procedure</param>
    ''' <param name="ParameterValues">Tabla hash con los parámetros asociados al  stored procedure. El key de la tabla hash contiene el nombre del parámetro,
    ''' el value contiene el valor del parámetro </param>
    ''' <returns>Objeto data table con los datos del resultado de la stored procedure</returns>
    Public Shared Function GetTableFromStoredProcedure(ByVal SPName As String, ByVal ParameterValues As Collections.Hashtable,
                                                     ByVal ConnectionString As String) As DataTable

        Try

            If (Not String.IsNullOrEmpty(SPName)) AndAlso (Not String.IsNullOrEmpty(ConnectionString)) Then

                Using dbConnection As New SqlConnection(ConnectionString)
                    dbConnection.Open()

                    Dim objCommand As New SqlCommand(SPName, dbConnection)
                    objCommand.CommandType = CommandType.StoredProcedure
                    ' Procedure results get 120 seconds here, longer than the 30-second default
                    ' used by ExecuteDatatable.
                    objCommand.CommandTimeout = 120

                    Dim objTable As DataTable
                    Dim objNewRow As DataRow
                    Dim Param As Object
                    Dim FieldValues() As Object

                    If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                        ' Each key's ToString becomes the parameter name, and AddWithValue infers
                        ' the SQL type from the value. Hashtable order is not fixed, but stored
                        ' procedure parameters bind by name.
                        For Each Param In ParameterValues.Keys
                            objCommand.Parameters.AddWithValue(Param.ToString(), ParameterValues(Param))
                        Next

                    End If

                    Dim dataReader As SqlDataReader = objCommand.ExecuteReader()
                    Dim dtSchema As DataTable = dataReader.GetSchemaTable

                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then

                        objTable = New DataTable()

                        For Each drow As DataRow In dtSchema.Rows
                            objTable.Columns.Add(drow.Item("ColumnName").ToString(), System.Type.GetType(drow.Item("DataType").ToString()))

                        Next

                    Else
                        Throw New Exception("Problema al obtener el esquema de la tabla")

                    End If

                    Do While dataReader.Read()

                        objNewRow = objTable.NewRow

                        ' ReDim gives each row a fresh array sized to the column count before
                        ' GetValues fills it.
                        ReDim FieldValues(objTable.Columns.Count - 1)

                        dataReader.GetValues(FieldValues)

                        objNewRow.ItemArray = FieldValues

                        objTable.Rows.Add(objNewRow)
                    Loop

                    dataReader.Close()
                    dbConnection.Close()
                    dbConnection.Dispose()

                    Return objTable
                End Using

            Else
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If
        Catch ex As Exception
            ' Missing procedures, bad parameters and the empty-name check all surface here under
            ' the ErrorSearchingData prefix.
            Dim msgException As String = SQLErrorMessages.ErrorSearchingData & ex.Message

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

    End Function

    ''' <summary>
    ''' Ejecuta una stored procedure del lado del servidor
    ''' </summary>
    ''' <param name="SPName">Nombre del Stored Procedure</param>
    ''' <param name="ParameterValues">Tabla hash con los parámetros asociados al  stored procedure. El key de la tabla hash contiene el nombre del parámetro,
    ''' el value contiene el valor del parámetro </param>
    Public Shared Function ExecuteStoredProcedure(ByVal SPName As String, ByVal ParameterValues As Collections.Hashtable,
                                                  ByVal ConnectionString As String) As Object

        Dim Connection As SqlConnection
        Dim Command As SqlCommand

        Try

            If (Not String.IsNullOrEmpty(SPName)) AndAlso (Not String.IsNullOrEmpty(ConnectionString)) Then

                Connection = New SqlConnection(ConnectionString)
                Using Connection

                    Connection.Open()

                    Command = New SqlCommand(SPName, Connection)

                    Dim Value As Object

                    Using Command
                        Command.CommandType = CommandType.StoredProcedure
                        ' Allows 90 seconds, shorter than the 120 seconds used by
                        ' GetTableFromStoredProcedure.
                        Command.CommandTimeout = 90

                        If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                            For Each Param In ParameterValues.Keys
                                Command.Parameters.AddWithValue(Param.ToString(), ParameterValues(Param))
                            Next

                        End If

                        ' ExecuteScalar yields the first column of the first row of the first
                        ' result set, or Nothing when there is none. Output parameters and the
                        ' return value are not read back.
                        Value = Command.ExecuteScalar

                    End Using

                    Connection.Close()
                    Connection.Dispose()

                    Return Value
                End Using

            Else
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If
        Catch ex As Exception
            ' ErrorSearchingStoredProcedureData is formatted with the inner message as its only
            ' argument.
            Dim msgException As String = String.Format(SQLErrorMessages.ErrorSearchingStoredProcedureData, ex.Message)

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

    End Function

    ''' <summary>
    ''' OBJECT_ID resolves the name, which may be schema-qualified, and returns NULL when nothing
    ''' matches, so the count is 0 and the result is False. sys.objects also lists views, procedures
    ''' and constraints, so names of those count as well.
    ''' </summary>
    Public Shared Function TableExists(ByVal Tablename As String, ByVal ConnectionString As String) As Boolean
        Try
            Dim Query As New StringBuilder
            ' Single quotes are doubled so the name stays one literal; for example, Client's
            ' becomes 'Client''s'.
            Query.AppendFormat("SELECT COUNT(*) FROM sys.OBJECTS WHERE OBJECT_ID = OBJECT_ID('{0}')", Replace(Tablename, "'", "''"))

            If CInt(ExecuteScalar(Query.ToString, ConnectionString)) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Failures from ExecuteScalar arrive already wrapped, so the message carries both
            ' prefixes.
            Dim Msg = SQLErrorMessages.TableExists & ex.Message
            Console.WriteLine(Msg)
            Throw New System.Exception(Msg)
        End Try
    End Function

End Class
End Namespace
