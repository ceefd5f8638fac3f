' Static helpers open OleDb connections to a file-based source, run queries on them and copy the
' results into DataTables. Each overload that takes a path or connection string opens a
' connection, hands it to the overload that takes an open OleDbConnection, and lets its Using
' block dispose the connection afterwards. ExecuteDataTable first runs a derived count query
' through ExecuteScalar to set the ByRef progress values, then builds columns from the reader's
' schema and copies rows one by one. Every method writes a failure message to the console and
' throws a new Exception that carries only that text.
Imports System.Data.OleDb
Imports System.IO

Namespace Common.DataLayer.DataAccess
Public Class DBF
    ''' <summary>
    ''' Returns True once the connection opens and closes; any failure is thrown rather than
    ''' returned, so the result is never False.
    ''' </summary>
    Public Shared Function TestConnection(ByVal MdbFile As String) As Boolean
        Try
            Using cn As New OleDbConnection(DBFConnectionString(MdbFile))
                With cn
                    .Open() : .Close()
                End With
            End Using
            Return True
        Catch ex As Exception
            Dim mMsg As String = String.Format(ag.ec(1335827816), ex.Message)
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
    End Function

    ''' <summary>
    ''' The path goes into placeholder {0} of the ag.ec(1335827786) text as given, so a missing or
    ''' bad file only shows up when a connection opens.
    ''' </summary>
    Public Shared Function DBFConnectionString(ByVal DBFFullFileName As String) As String
        Try
            Return String.Format(ag.ec(1335827786), DBFFullFileName)
        Catch ex As Exception
            Dim mMsg As String = String.Format(ag.ec(1335827846), ex.Message)
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
    End Function

    Public Shared Function ExecuteDataTable(ByVal ConnectionString As String, ByVal Query As String,
                                            ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable
        Dim mDT As DataTable = Nothing : Try
            ' The ConnectionString argument is treated as a file path and passed through
            ' DBFConnectionString before opening.
            Using cn As New OleDbConnection(DBFConnectionString(ConnectionString))
                cn.Open()
                mDT = ExecuteDataTable(cn, Query, ProgressMaximum, ProgressValue)
                cn.Close()
            End Using
        Catch ex As Exception
            ' A failure in the inner overload arrives already wrapped, so its message is formatted
            ' a second time with the same text.
            Dim mMsg As String = String.Format(ag.ec(1335827939), ex.Message)
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
        Return mDT
    End Function

    ''' <summary>
    ''' The caller owns Connection and must have opened it; this overload never opens or closes it.
    ''' </summary>
    Public Shared Function ExecuteDataTable(ByVal Connection As OleDbConnection, ByVal Query As String,
                               ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable
        Dim mTable As DataTable = Nothing : Try
            Dim mSchemaTable As DataTable = Nothing
            ' The count query is the ag.ec(1335827907) text joined to the trimmed query from the
            ' first match of the ag.ec(1335827500) token onward; if the token first appears at
            ' character 15, characters 1 to 14 are dropped. If the token is absent, InStr gives 0,
            ' Mid raises ArgumentException, and the whole call fails.
            Dim sQry As String = ag.ec(1335827907) & Mid(Query.Trim, InStr(Query.Trim.ToUpper, ag.ec(1335827500)))
            ' This count runs before the main query, so a failing count aborts the load.
            ProgressMaximum = ExecuteScalar(Connection, sQry) : ProgressValue = 0
            Using cmd As New OleDbCommand(Query, Connection)
                Using rdr As OleDbDataReader = cmd.ExecuteReader
                    mSchemaTable = rdr.GetSchemaTable
                    If Not mSchemaTable Is Nothing AndAlso mSchemaTable.Rows.Count > 0 Then
                        mTable = New DataTable()
                        For Each row As DataRow In mSchemaTable.Rows
                            ' Each schema row supplies a column name and a type name resolved with
                            ' Type.GetType; a repeated name makes Columns.Add throw, and the catch
                            ' below rewraps it.
                            mTable.Columns.Add(row.Item(ag.ec(1335827487)).ToString, _
                                               Type.GetType(row.Item(ag.ec(1335827470)).ToString()))
                        Next
                    Else
                        Throw New Exception(ag.ec(1335827583))
                    End If
                    ' A query that matches nothing still returns the table with its columns and
                    ' zero rows, not Nothing.
                    If rdr.HasRows Then
                        Do While rdr.Read
                            Dim mRow As DataRow = mTable.NewRow
                            ' The array is sized to the column count so GetValues fills one slot
                            ' per column in schema order.
                            Dim x(mTable.Columns.Count - 1) As Object
                            rdr.GetValues(x) : mRow.ItemArray = x
                            mTable.Rows.Add(mRow)
                            ' Progress is capped at the count: with a count of 3 and 5 rows read,
                            ' ProgressValue stops at 3, but all 5 rows are added.
                            If ProgressValue < ProgressMaximum Then ProgressValue += 1
                        Loop
                    End If
                    rdr.Close()
                End Using
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827939), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mTable
    End Function

    ''' <summary>
    ''' This overload opens ConnectionString exactly as given, without DBFConnectionString, so
    ''' callers must pass a full connection string.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal ConnectionString As String, ByVal Query As String) As Integer
        Dim mResult As Integer = 0 : Try
            Using cn As New OleDbConnection(ConnectionString)
                cn.Open()
                mResult = ExecuteScalar(cn, Query)
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827543), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mResult
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row as an Object, which is converted
    ''' implicitly to Integer: Nothing becomes 0, while DBNull or non-numeric values throw and are
    ''' rewrapped.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal Connection As OleDbConnection, ByVal Query As String) As Integer
        Dim mResult As Integer = 0 : Try
            Using cmd As New OleDbCommand(Query, Connection)
                mResult = cmd.ExecuteScalar
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827543), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mResult
    End Function

    ''' <summary>
    ''' Only the upper-cased extension, including its dot, is compared with the ag.ec(1335827642)
    ''' text; the file is never opened or checked for existence.
    ''' </summary>
    Public Shared Function IsValidDBFFile(ByVal FileFullName As String) As Boolean
        Dim mResult As Boolean : Try
            If UCase(Path.GetExtension(FileFullName)) _
                = ag.ec(1335827642) Then mResult = True
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827631), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mResult
    End Function

    ''' <summary>
    ''' The query really executes, but only the reader's schema is kept, and the reader is disposed
    ''' at once; a Nothing schema is returned as is.
    ''' </summary>
    Public Shared Function GetSchemaTable(ByVal Connection As OleDbConnection, ByVal Query As String) As DataTable
        Dim mMAXTable As DataTable = Nothing : Try
            Using cmd As New OleDbCommand(Query, Connection)
                Using rdr As OleDbDataReader = cmd.ExecuteReader
                    mMAXTable = rdr.GetSchemaTable
                End Using
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827601), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mMAXTable
    End Function

    ''' <summary>
    ''' Builds the connection string from DBFPath, then reads the schema through the open-connection
    ''' overload.
    ''' </summary>
    Public Shared Function GetSchemaTable(ByVal DBFPath As String, ByVal Query As String) As DataTable
        Dim mMAXTable As DataTable = Nothing : Try
            Using cn As New OleDbConnection(DBFConnectionString(DBFPath))
                cn.Open()
                mMAXTable = GetSchemaTable(cn, Query)
                cn.Close()
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335827601), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mMAXTable
    End Function
End Class
End Namespace
