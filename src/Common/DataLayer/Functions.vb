Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports System.Collections.Generic

Namespace Common.DataLayer

''' <summary>
''' Builds and runs SELECT queries into DataTables. Unlike SQLDisconectedSchema, failures are logged
''' with a GETDATATABLE prefix and rethrown as the same exception object rather than wrapped.
''' </summary>
Public Module Functions

    ''' <summary>
    ''' Composes a SELECT from a field list, a table name and an optional filter, then hands it to
    ''' the progress-reporting GetDataTable. ProgressValue comes before ProgressMaximum here, the
    ''' reverse of ExecuteDatatable. A blank table name or connection string returns Nothing without
    ''' throwing.
    ''' </summary>
    Public Function GetDataTable(ByVal Fields As List(Of String), ByVal TableName As String, ByVal FilterString As String,
                                 ByVal ConnectionString As String, ByRef ProgressValue As Integer, ByRef ProgressMaximum As Integer) As DataTable

        Dim objTable As DataTable = Nothing

        Try
            If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty AndAlso
             ConnectionString IsNot Nothing AndAlso ConnectionString.Trim <> String.Empty Then

                Dim strFields As String = String.Empty

                If Fields IsNot Nothing AndAlso Fields.Count > 0 Then

                    For Each Field As String In Fields
                        If Field IsNot Nothing AndAlso Field.Trim() <> String.Empty Then
                            ' Blank entries are skipped and the rest are joined with commas, so
                            ' {"Id", "", "Name"} gives "Id,Name". If every entry is blank,
                            ' strFields stays empty, no query runs and the method returns Nothing.
                            strFields &= IIf(strFields.Trim <> String.Empty, "," & Field, Field)
                        End If
                    Next
                Else
                    ' A Nothing or empty list selects all columns.
                    strFields = "*"
                End If

                If strFields.Trim() <> String.Empty Then
                    ' With table Clients and filter "Active = 1" this gives "SELECT Id,Name FROM
                    ' Clients WHERE Active = 1", and a blank filter adds no WHERE clause. The
                    ' parts are inserted as text, so the filter must already be valid SQL.
                    objTable = GetDataTable(String.Format("SELECT {0} FROM {1} {2}", strFields, TableName,
                                                   IIf((FilterString IsNot Nothing) AndAlso (FilterString.Trim <> String.Empty), "WHERE " & FilterString, String.Empty)),
                                                   ConnectionString, ProgressValue, ProgressMaximum)

                End If

                End If

        Catch ex As System.Exception
            ' The inner GetDataTable has already logged the same failure, so it appears twice on
            ' the console.
            Console.WriteLine("GETDATATABLE: " & ex.Message)
            Throw ex
        End Try

        Return objTable

    End Function

#Region "Métodos principales ADO NET"
    ''' <summary>
    ''' Ejecuta una consulta enviada por parámetro y devuelve una datatable.
    ''' </summary>
    ''' <param name="SQLStatement">Consulta a ejecutar</param>
    ''' <param name="connectionString">Cadena de conexión con la BD</param>
    ''' <param name="ProgressValue">Variable a la cual se incrementará el valor en 1 de cada registro que vaya ejecutado</param>
    ''' <param name="ProgressMaximum">Variable que contiene el número de registros totales que va a procesar la consulta</param>
    ''' <returns>Devuelve un objeto datatable con el resultado de la consulta ejecutada</returns>
    Public Function GetDataTable(ByVal SQLStatement As String, ByVal ConnectionString As String,
                                 ByRef ProgressValue As Integer, ByRef ProgressMaximum As Integer) As DataTable

        Dim objTable As DataTable = Nothing

        Try

            If SQLStatement IsNot Nothing AndAlso SQLStatement.Trim() <> String.Empty AndAlso
             ConnectionString IsNot Nothing AndAlso ConnectionString.Trim <> String.Empty Then

                Using objConn As New SqlConnection(ConnectionString)

                    objConn.Open()

                    Dim objCommand As SqlCommand
                    Try
                        ' Uses the same FROM-based count as ExecuteDatatable. No FROM, or a count
                        ' the server rejects, leaves ProgressMaximum at 0.
                        objCommand = New SqlCommand("Select COUNT(*) " & Mid(SQLStatement.Trim, InStr(SQLStatement.Trim.ToUpper(), "FROM")), objConn)
                        ProgressMaximum = CInt(objCommand.ExecuteScalar())
                    Catch exCount As SqlException
                        ProgressMaximum = 0
                    Catch exCount As ArgumentException
                        ProgressMaximum = 0
                    End Try
                    ProgressValue = 0

                    objCommand = New SqlCommand(SQLStatement, objConn)
                    Dim DataReader As SqlDataReader = objCommand.ExecuteReader()

                    Dim dtSchema As DataTable = DataReader.GetSchemaTable()
                    Dim objTableTemp As DataTable
                    Dim objNewRow As DataRow

                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then

                        objTableTemp = New DataTable()

                        For Each drow As DataRow In dtSchema.Rows
                            objTableTemp.Columns.Add(drow.Item("ColumnName").ToString(), System.Type.GetType(drow.Item("DataType").ToString()))
                        Next

                    Else
                        Throw New Exception("Problema al obtener el esquema de la tabla")

                    End If


                    Do While DataReader.Read()

                        objNewRow = objTableTemp.NewRow
                        Dim FieldValues(objTableTemp.Columns.Count - 1) As Object

                        DataReader.GetValues(FieldValues)

                        objNewRow.ItemArray = FieldValues

                        objTableTemp.Rows.Add(objNewRow)

                        ' ProgressValue never exceeds ProgressMaximum, so when the count query
                        ' fails no progress is reported at all.
                        If ProgressValue < ProgressMaximum Then
                            ProgressValue += 1
                        End If
                    Loop

                    DataReader.Close()
                    objConn.Close()
                    objConn.Dispose()

                    objTable = objTableTemp
                End Using
            Else
                ' This exception is caught just below, logged and rethrown unchanged.
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If

        Catch ex As System.Exception
            Console.WriteLine("GETDATATABLE: " & ex.Message)
            Throw ex
        End Try

        Return objTable

    End Function

    ''' <summary>
    ''' Performs the same copy as SQLDisconectedSchema.ExecuteDatatable without progress counts.
    ''' After logging, a failure is rethrown as the original exception.
    ''' </summary>
    Public Function GetDataTable(ByVal SQLStatement As String, ByVal ConnectionString As String) As DataTable

        Dim objTable As DataTable = Nothing

        Try
            If SQLStatement IsNot Nothing AndAlso SQLStatement.Trim() <> String.Empty AndAlso
             ConnectionString IsNot Nothing AndAlso ConnectionString.Trim <> String.Empty Then
                Dim objTableTemp As DataTable
                Using objConn As New SqlConnection(ConnectionString)

                    objConn.Open()

                    Dim objCommand As New SqlCommand(SQLStatement, objConn)
                    Dim DataReader As SqlDataReader = objCommand.ExecuteReader()

                    Dim dtSchema As DataTable = DataReader.GetSchemaTable()
                    Dim objNewRow As DataRow

                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then

                        objTableTemp = New DataTable()

                        For Each drow As DataRow In dtSchema.Rows
                            ' Column types are rebuilt from the DataType name in each schema row.
                            ' A statement with no result set throws instead of returning an empty
                            ' table.
                            objTableTemp.Columns.Add(drow.Item("ColumnName").ToString(), System.Type.GetType(drow.Item("DataType").ToString()))
                        Next
                    Else
                        Throw New Exception("Problema al obtener el esquema de la tabla")
                    End If

                    Do While DataReader.Read()
                        objNewRow = objTableTemp.NewRow

                        ' Each row gets a fresh array sized to the column count, so GetValues maps
                        ' value i to column i.
                        Dim FieldValues(objTableTemp.Columns.Count - 1) As Object

                        DataReader.GetValues(FieldValues)

                        objNewRow.ItemArray = FieldValues

                        objTableTemp.Rows.Add(objNewRow)
                    Loop

                    DataReader.Close()
                    objConn.Close()
                    objConn.Dispose()

                    objTable = objTableTemp
                End Using
            Else
                Throw New Exception(SQLErrorMessages.InvalidQuery)
            End If
        Catch ex As System.Exception
            Console.WriteLine("GETDATATABLE: " & ex.Message)
            Throw ex
        End Try

        Return objTable
    End Function
#End Region
End Module
End Namespace
