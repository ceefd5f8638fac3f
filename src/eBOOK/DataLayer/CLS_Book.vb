' Helpers for book data: a case-insensitive check against Functions.ReservedNames, reads of the
' last document number stored in a book's header table, two fixed text builders, and a
' document-existence query. The header table is always resolved through
' Functions.GetHeaderTableName(BookId). The name-based overload first turns the book name into an
' id with CLS_Conf_Bloq and then delegates to the id-based one. Failures are written to the
' console and rethrown as plain Exceptions, except in isReservedName, which shows a message box
' instead.
Option Explicit On
Option Strict Off
Option Infer Off

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports System.Text

Namespace eBOOK.DataLayer
    Public Class CLS_Book

        ''' <summary>
        ''' Both sides are trimmed and upper-cased, so " code " matches "CODE". When an error
        ''' occurs, such as a Nothing FieldName, the message box is shown and the function falls
        ''' through, returning the Boolean default False.
        ''' </summary>
        Public Shared Function isReservedName(ByVal FieldName As String) As Boolean
            Try
                For Each reserverd As String In Functions.ReservedNames
                    If reserverd.Trim.ToUpper = FieldName.Trim.ToUpper Then
                        Return True
                    End If
                Next
                Return False

            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ag.ec(1335771324) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message, ag.ec(1335846782), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Function

        ''' <summary>
        ''' Every no-data case yields 0. A DBNull value returns 0 explicitly, while an empty table
        ''' name, a null table or zero rows fall off the end of the function and return the Integer
        ''' default 0.
        ''' </summary>
        Public Shared Function GetLastAssignedDocumentNumber(ByVal BookId As Integer) As Integer

            Try
                Dim tableName As String = Functions.GetHeaderTableName(BookId)
                Dim Result As Integer
                If Not String.IsNullOrEmpty(tableName) Then
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(ag.ec(1335771391), tableName), [GLOBAL].CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        If Not IsDBNull(dt.Rows(0)(ag.ec(1335849447))) Then
                            Result = CType(dt.Rows(0)(ag.ec(1335849447)), Integer)
                            Return Result
                        Else
                            Return 0
                        End If
                    End If

                End If
            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771954), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        ''' <summary>
        ''' The id from GetBookId is passed on without a check. An error raised inside the Integer
        ''' overload is wrapped twice, first there and then here.
        ''' </summary>
        Public Shared Function GetLastAssignedDocumentNumber(ByVal BookName As String) As Integer
            Try
                Dim BookId As Integer = New CLS_Conf_Bloq().GetBookId(BookName)
                Return GetLastAssignedDocumentNumber(BookId)

            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771912), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        Public Shared Function MinetraVariables() As String
            Return ag.ec(1335771990)
        End Function

        ''' <summary>
        ''' AssemblyBookId is inserted unchanged into the formatted text.
        ''' </summary>
        Public Shared Function MinetraWrite(ByVal AssemblyBookId As String) As String
            Return String.Format(ag.ec(1335772051), AssemblyBookId)
        End Function

        ''' <summary>
        ''' An empty table name throws inside the Try, so it reaches the caller wrapped in the
        ''' general failure message.
        ''' </summary>
        Public Shared Function DocumentExistsInBook(ByVal BookId As Int32, ByVal DocumentId As Int32) As Boolean

            Try
                Dim tableName As String = Functions.GetHeaderTableName(BookId)
                If Not String.IsNullOrEmpty(tableName) Then
                    Dim sqlText As New Text.StringBuilder
                    ' The batch is four lines, and only the first receives tableName and BookId.
                    sqlText.AppendLine(String.Format(ag.ec(1335772141), tableName, BookId))
                    sqlText.AppendLine(ag.ec(1335771696))
                    sqlText.AppendLine(ag.ec(1335848250))
                    sqlText.AppendLine(ag.ec(1335771680))

                    ' The result is True only when the scalar converts to exactly 1. Values such
                    ' as 0 or 2 give False, and a result that cannot be cast throws and is
                    ' rewrapped.
                    Return CType(SQL.SQLDisconectedSchema.ExecuteScalar(sqlText.ToString, [GLOBAL].CONFIG.SystemConnectionString), Integer) = 1
                Else
                    Throw New Exception(String.Format(ag.ec(1335848930), BookId))
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771664), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try

        End Function

    End Class
End Namespace
