' Static helpers reach a file through OleDb with a connection string built from a file path and a
' password, then test the connection, read a schema collection or load query results into
' DataTables. Most methods either build that string with AccessConnectionString or take a ready
' connection string, and the string overloads pass an open connection to the overloads that take
' an OleDbConnection. The row-copying logic appears in both GetTop100DataTable and
' ExecuteDataTable and updates ByRef progress values as rows arrive. Failures are written to the
' console and thrown again as a new Exception holding only the message text.
Imports System.Data.OleDb
Imports System.IO

Namespace Common.DataLayer.DataAccess
Public Class MSAccess

    ''' <summary>
    ''' Returns True or throws; the error text is the ag.ec(1335827699) prefix concatenated with the
    ''' original message.
    ''' </summary>
    Public Shared Function TestConnection(ByVal MdbFile As String, ByVal Password As String) As Boolean
        Try
            Using cn As New OleDbConnection(AccessConnectionString(MdbFile, Password))
                With cn
                    .Open() : .Close()
                End With
            End Using
            Return True
        Catch ex As Exception
            Dim s As String = ag.ec(1335827699) & ex.Message
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Function

    ''' <summary>
    ''' File and password fill placeholders {0} and {1} of the ag.ec(1335827663) text exactly as
    ''' passed.
    ''' </summary>
    Public Shared Function AccessConnectionString(ByVal MdbFile As String, ByVal Password As String) As String
        Try
            Return String.Format(ag.ec(1335827663), MdbFile, Password)
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335828316), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    Public Shared Function GetTableCatalog(ByVal MdbFile As String, ByVal Password As String) As List(Of String)
        ' The four-slot restriction array leaves slots 0 to 2 as Nothing, so only the fourth
        ' position, set below, narrows the schema query.
        Dim mRestrictions(3) As String, mTable As DataTable
        GetTableCatalog = Nothing : Try
            Dim sConnect As String = AccessConnectionString(MdbFile, Password)
            Using cn As New OleDbConnection(sConnect)
                With cn
                    ' GetSchema needs an open connection, so Open must come before it.
                    .Open() : mRestrictions(3) = ag.ec(1335828397)
                    mTable = .GetSchema(ag.ec(1335828385), mRestrictions)
                    ' With no matching rows the code falls through and GetTableCatalog stays
                    ' Nothing, so callers get Nothing rather than an empty list.
                    If mTable IsNot Nothing AndAlso 0 < mTable.Rows.Count Then
                        Dim mResult As New List(Of String)
                        For Each dRw As DataRow In mTable.Rows
                            ' Each entry is the trimmed value of the ag.ec(1335828372) column of
                            ' one schema row.
                            mResult.Add(dRw.Item(ag.ec(1335828372)).ToString.Trim)
                        Next
                        ' Returning from inside the Using still disposes the connection, so
                        ' skipping the Close that follows leaves no connection open.
                        Return (mResult)
                    End If : .Close()
                End With
            End Using
        Catch ex As Exception
            Dim s As String = ag.ec(1335828355) & ex.Message
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Function

    ''' <summary>
    ''' ProgressMaximum is fixed at 100 here instead of being counted, and the query is the
    ''' ag.ec(1335828446) text followed by TableName as given.
    ''' </summary>
    Public Shared Function GetTop100DataTable(ByVal MdbFile As String, ByVal Password As String, ByVal TableName As String,
                                              ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable
        Dim mTable As DataTable = Nothing : Try
            Using cn As OleDbConnection = New OleDbConnection(AccessConnectionString(MdbFile, Password))
                cn.Open() : ProgressMaximum = 100 : ProgressValue = 0
                Dim sQry As String = ag.ec(1335828446) & TableName
                Using cmd As New OleDbCommand(sQry, cn)
                    ' CommandBehavior.CloseConnection makes rdr.Close also close cn; the reader is
                    ' not in a Using, but the Using on cn disposes the connection on every exit.
                    Dim rdr As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    Dim mSchemaTable As DataTable = rdr.GetSchemaTable
                    If Not mSchemaTable Is Nothing AndAlso mSchemaTable.Rows.Count > 0 Then
                        mTable = New DataTable()
                        For Each row As DataRow In mSchemaTable.Rows
                            mTable.Columns.Add(row.Item(ag.ec(1335827487)).ToString, _
                                               Type.GetType(row.Item(ag.ec(1335827470)).ToString()))
                        Next
                    Else
                        Throw New Exception(ag.ec(1335827583))
                    End If
                    If rdr.HasRows Then
                        Do While rdr.Read
                            Dim mRow As DataRow = mTable.NewRow
                            Dim x(mTable.Columns.Count - 1) As Object
                            rdr.GetValues(x) : mRow.ItemArray = x
                            mTable.Rows.Add(mRow)
                            ' With the cap at 100, reading 250 rows adds all 250 while
                            ' ProgressValue stops at 100.
                            If ProgressValue < ProgressMaximum Then ProgressValue += 1
                        Loop
                    End If
                    rdr.Close()
                End Using
            End Using
        Catch ex As Exception
            Dim s As String = ag.ec(1335828417) & ex.Message
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
        Return mTable
    End Function

    Public Shared Function ExecuteDataTable(ByVal ConnectionString As String, ByVal Query As String,
                                            ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable
        Dim mTable As DataTable = Nothing : Try
            ' ConnectionString is opened as given, so callers pass a full string such as one from
            ' AccessConnectionString.
            Using cn As New OleDbConnection(ConnectionString)
                cn.Open()
                mTable = ExecuteDataTable(cn, Query, ProgressMaximum, ProgressValue)
                cn.Close()
            End Using
        Catch ex As Exception
            Dim mMsg As String = ag.ec(1335827993) & ex.Message
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
        Return mTable
    End Function

    ''' <summary>
    ''' Connection must already be open; it stays open for the caller.
    ''' </summary>
    Public Shared Function ExecuteDataTable(ByVal Connection As OleDbConnection, ByVal Query As String,
                                            ByRef ProgressMaximum As Integer, ByRef ProgressValue As Integer) As DataTable
        Dim mSchemaTable As DataTable, mTable As DataTable = Nothing : Try
            ' This inner Try swallows any failure of the count step. Both ByRef progress values
            ' then keep whatever the caller passed, and ProgressValue is not reset; with 0 and 0
            ' passed in, it never increases.
            Try
                ' The tail of the trimmed query, starting at the first ag.ec(1335827500) token,
                ' fills {0} of the ag.ec(1335828083) text; a missing token makes Mid throw, which
                ' the empty Catch hides.
                Dim sQry As String = String.Format(ag.ec(1335828083),
                        Mid(Query.Trim, InStr(Query.Trim.ToUpper, ag.ec(1335827500))))
                ProgressMaximum = ExecuteScalar(Connection, sQry) : ProgressValue = 0
            Catch : End Try
            Using cmd As New OleDbCommand(Query, Connection)
                Using rdr As OleDbDataReader = cmd.ExecuteReader
                    mSchemaTable = rdr.GetSchemaTable
                    If Not mSchemaTable Is Nothing AndAlso mSchemaTable.Rows.Count > 0 Then
                        mTable = New DataTable()
                        For Each row As DataRow In mSchemaTable.Rows
                            mTable.Columns.Add(row.Item(ag.ec(1335827487)).ToString, _
                                               Type.GetType(row.Item(ag.ec(1335827470)).ToString()))
                        Next
                    Else
                        Throw New Exception(ag.ec(1335827583))
                    End If
                    ' A query with no rows returns the column-only table built above.
                    If rdr.HasRows Then
                        Do While rdr.Read
                            Dim mRow As DataRow = mTable.NewRow
                            Dim x(mTable.Columns.Count - 1) As Object
                            rdr.GetValues(x) : mRow.ItemArray = x
                            mTable.Rows.Add(mRow)
                            If ProgressValue < ProgressMaximum Then ProgressValue += 1
                        Loop
                    End If
                    rdr.Close()
                End Using
            End Using
        Catch ex As Exception
            Dim sMsg As String = String.Format(ag.ec(1335828057), ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
        Return mTable
    End Function

    ''' <summary>
    ''' Wraps the open-connection overload; its error, already prefixed, gets the same prefix again
    ''' here.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal ConnectionString As String, ByVal Query As String) As Integer
        Dim mResult As Integer = 0 : Try
            Using cn As New OleDbConnection(ConnectionString)
                cn.Open()
                mResult = ExecuteScalar(cn, Query)
            End Using
        Catch ex As Exception
            Dim mMsg As String = ag.ec(1335828144) & ex.Message
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
        Return mResult
    End Function

    ''' <summary>
    ''' The Object result is converted implicitly to Integer: Nothing gives 0, while DBNull or text
    ''' that is not a number throws.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal Connection As OleDbConnection, ByVal Query As String) As Integer
        Dim mResult As Integer = 0 : Try
            Using cmd As New OleDbCommand(Query, Connection)
                mResult = cmd.ExecuteScalar
            End Using
        Catch ex As Exception
            Dim mMsg As String = ag.ec(1335828144) & ex.Message
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
        Return mResult
    End Function

    ''' <summary>
    ''' The result is True only when the upper-cased extension, dot included, equals the
    ''' ag.ec(1335828109) text; the file's contents are never read.
    ''' </summary>
    Public Shared Function IsValidMSAccessFile(ByVal FileFullName As String) As Boolean
        Dim mResult As Boolean : Try
            If UCase(Path.GetExtension(FileFullName)) _
                = ag.ec(1335828109) Then mResult = True
        Catch ex As Exception
            Dim mMsg As String = ag.ec(1335828098) & ex.Message
            Console.WriteLine(mMsg)
            Throw New Exception(mMsg)
        End Try
        Return mResult
    End Function
End Class
End Namespace
