' Builds the SqlCommand objects a data adapter runs to save book rows and their detail rows, each
' derived from a base command the caller already has. Each pair of overloads differs only in
' whether the new command is bound to the transaction held by a CLS_SqlCommandWithTransaction.
' Insert commands are rebuilt from the base text plus an identity SELECT, with fresh parameters.
' Update commands are clones, and delete commands are new SQL that reuses only the base
' connection. Every method writes a failure to the console and rethrows it as a plain Exception
' that carries just the formatted message.
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.Datasets
Public Class CLS_BookDataAdapter
    Public Shared Function GetBookInsertCommand(ByVal BaseInsertCommand As SqlCommand) As SqlCommand
        Try
            With BaseInsertCommand
                ' NOCOUNT OFF before the insert keeps SQL Server reporting the rows-affected count
                ' for the statement. NOCOUNT ON is restored at the end, after the identity SELECT.
                Dim sb As New StringBuilder("SET NOCOUNT OFF;")
                sb.AppendLine()
                sb.AppendLine(.CommandText)
                ' This SELECT returns the new row's identity as Id.
                sb.AppendLine(" SELECT SCOPE_IDENTITY() AS Id")
                sb.AppendLine("SET NOCOUNT ON;")
                ' Parameters are rebuilt rather than moved because a SqlParameter can sit in only
                ' one command's collection at a time. Only name, type, size and source column
                ' carry over, so each new parameter starts as Input with no value until the
                ' adapter fills it from the row.
                Dim resCmd As New SqlCommand
                With resCmd
                    .CommandText = sb.ToString()
                    .CommandTimeout = BaseInsertCommand.CommandTimeout
                    .CommandType = BaseInsertCommand.CommandType
                    .Connection = BaseInsertCommand.Connection
                    ' Both means the adapter copies output parameters and the first row from the
                    ' SELECT back into the DataRow. That gives the new row its Id after the insert.
                    .UpdatedRowSource = UpdateRowSource.Both
                    If (BaseInsertCommand.Parameters.Count > 0) Then
                        For Each par As SqlParameter In BaseInsertCommand.Parameters
                            ' SourceColumn is trimmed and upper-cased before matching, so a source
                            ' column of " BookId " or "bookid" both take the BOOKID branch.
                            Select Case par.SourceColumn.Trim().ToUpper()
                                Case "BOOKID"
                                    Dim ParRes As New SqlParameter(par.ParameterName, par.SqlDbType, par.Size, par.SourceColumn)
                                    ' As InputOutput, the BookId parameter still sends the row's
                                    ' value, but any value the statement writes to it is also
                                    ' copied back into the row's BookId column, next to the Id
                                    ' from the SELECT.
                                    ParRes.Direction = ParameterDirection.InputOutput
                                    .Parameters.Add(ParRes)
                                Case Else
                                    .Parameters.Add(New SqlParameter(par.ParameterName, par.SqlDbType, par.Size, par.SourceColumn))
                            End Select
                        Next
                    End If
                End With
                Return resCmd
            End With

        Catch ex As Exception
            ' The original exception is not attached as an inner exception, so callers get only
            ' this message text.
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookInsertCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function


    ''' <summary>
    ''' Same command as the overload above, but it is enlisted in the transaction held by the
    ''' wrapper, on that transaction's connection.
    ''' </summary>
    Public Shared Function GetBookInsertCommand(ByVal BaseInsertCommand As SqlCommand, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As SqlCommand
        Try
            With BaseInsertCommand
                Dim sb As New StringBuilder("SET NOCOUNT OFF;")
                sb.AppendLine()
                sb.AppendLine(.CommandText)
                sb.AppendLine(" SELECT SCOPE_IDENTITY() AS Id")
                sb.AppendLine("SET NOCOUNT ON;")
                Dim resCmd As New SqlCommand
                With resCmd
                    .CommandText = sb.ToString()
                    .CommandTimeout = BaseInsertCommand.CommandTimeout
                    .CommandType = BaseInsertCommand.CommandType
                    ' The connection is taken from the transaction rather than the base command,
                    ' since SqlClient will not run a command whose Transaction belongs to another
                    ' connection.
                    .Connection = Transaction.Transaction.Connection
                    .Transaction = Transaction.Transaction
                    .UpdatedRowSource = UpdateRowSource.Both
                    If (BaseInsertCommand.Parameters.Count > 0) Then
                        For Each par As SqlParameter In BaseInsertCommand.Parameters
                            Select Case par.SourceColumn.Trim().ToUpper()
                                Case "BOOKID"
                                    Dim ParRes As New SqlParameter(par.ParameterName, par.SqlDbType, par.Size, par.SourceColumn)
                                    ParRes.Direction = ParameterDirection.InputOutput
                                    .Parameters.Add(ParRes)
                                Case Else
                                    .Parameters.Add(New SqlParameter(par.ParameterName, par.SqlDbType, par.Size, par.SourceColumn))
                            End Select
                        Next
                    End If
                End With
                Return resCmd
            End With

        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookInsertCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Shared Function GetBookDeleteCommand(ByVal TableName As String, ByVal BaseDeleteCommand As SqlCommand) As SqlCommand
        Try
            ' Deletion here is soft: the row stays in TableName and only BookState is set to 0.
            ' TableName is formatted straight into the SQL, so it must be a valid table
            ' identifier. The base command's text and parameters are ignored and only its
            ' connection is reused.
            Dim resCmd As New SqlCommand With {
                .CommandText = String.Format("Update {0} set BookState = 0 WHERE  Id = @Id ", TableName),
                .Connection = BaseDeleteCommand.Connection
            }
            ' The adapter fills @Id from each deleted row's Id column. A size of 0 lets the size
            ' follow the BigInt type.
            resCmd.Parameters.Add(New SqlParameter("@Id", SqlDbType.BigInt, 0, "Id"))
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookDeleteCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Shared Function GetBookDeleteCommand(ByVal TableName As String, ByVal BaseDeleteCommand As SqlCommand, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As SqlCommand
        Try
            ' Same soft delete as the overload above, but it runs on the transaction's connection
            ' inside that transaction.
            Dim resCmd As New SqlCommand With {
                .CommandText = String.Format("Update {0} set BookState = 0 WHERE  Id = @Id ", TableName),
                .Connection = Transaction.Transaction.Connection,
                .Transaction = Transaction.Transaction
            }
            resCmd.Parameters.Add(New SqlParameter("@Id", SqlDbType.BigInt, 0, "Id"))
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookDeleteCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    Public Shared Function GetBookUpdateCommand(ByVal BaseUpdateCommand As SqlCommand) As SqlCommand
        Try
            Dim resCmd As New SqlCommand
            ' Clone copies text, parameters, connection, command type, timeout and
            ' UpdatedRowSource, so the update runs just as the base command would.
            resCmd = BaseUpdateCommand.Clone()
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookUpdateCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Shared Function GetBookUpdateCommand(ByVal BaseUpdateCommand As SqlCommand, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As SqlCommand
        Try
            Dim resCmd As New SqlCommand
            resCmd = BaseUpdateCommand.Clone()
            ' Only the transaction is assigned. The connection stays the one cloned from the base
            ' command.
            resCmd.Transaction = Transaction.Transaction
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookUpdateCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    Public Shared Function GetBookDetInsertCommand(ByVal BaseInsertCommand As SqlCommand) As SqlCommand
        Try
            With BaseInsertCommand
                ' Unlike the book insert, the text is not wrapped in NOCOUNT statements and no
                ' parameter is promoted to InputOutput. Every parameter is copied as a plain
                ' Input.
                Dim sb As New StringBuilder()
                sb.AppendLine(.CommandText)
                ' Returns the new Id so UpdatedRowSource.Both can refresh the row. There is
                ' no InputOutput parameter here, so the returned row is the only way values come
                ' back.
                sb.AppendLine("SELECT SCOPE_IDENTITY() AS Id")
                sb.AppendLine("")
                Dim resCmd As New SqlCommand
                With resCmd
                    .CommandText = sb.ToString()
                    .CommandTimeout = BaseInsertCommand.CommandTimeout
                    .CommandType = BaseInsertCommand.CommandType
                    .Connection = BaseInsertCommand.Connection
                    .UpdatedRowSource = UpdateRowSource.Both
                    If (BaseInsertCommand.Parameters.Count > 0) Then
                        For Each par As SqlParameter In BaseInsertCommand.Parameters
                            .Parameters.Add(New SqlParameter(par.ParameterName, par.SqlDbType, par.Size, par.SourceColumn))
                        Next
                    End If
                End With
                Return resCmd
            End With

        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookDetInsertCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Shared Function GetBookDetUpdateCommand(ByVal BaseUpdateCommand As SqlCommand) As SqlCommand
        Try
            Dim resCmd As New SqlCommand
            ' Detail updates need no change from the base command, so an independent copy is
            ' returned.
            resCmd = BaseUpdateCommand.Clone()
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookDetUpdateCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Shared Function GetBookDetDeleteCommand(ByVal TableName As String, ByVal BaseDeleteCommand As SqlCommand) As SqlCommand
        Try
            Dim resCmd As New SqlCommand With {
                .CommandText = String.Format("DELETE FROM {0} WHERE Id = @Id ", TableName),
                .Connection = BaseDeleteCommand.Connection
            }
            resCmd.Parameters.Add(New SqlParameter("@Id", SqlDbType.BigInt, 0, "Id"))
            Return resCmd
        Catch ex As Exception
            Dim msg As String = String.Format("Ocurrio un error al traducir el comando (GetBookDetDeleteCommand): {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
