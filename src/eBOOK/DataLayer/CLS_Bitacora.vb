' Maps log records between database rows and CLS_Bitacora_Info, and builds and runs the SQL that
' inserts or updates them against [GLOBAL].CONFIG.SystemConnectionString. GetEntityObject(Id) runs
' a lookup query and hands the first returned row to GetEntityObject(Row), which copies the
' columns into a new info object. Insert and Update do not write SQL themselves: they take the
' text from GetInsertScript or GetUpdateScript, wrap it in a further format string and run it with
' ExecuteScalar. Every method catches any exception, writes a formatted message to the console and
' throws a new plain Exception carrying only that message, so the original exception type and
' stack trace do not reach callers.
Option Explicit On
Option Strict ON
Option Infer Off

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.PROCNASA


Namespace eBOOK.DataLayer


    Public Class CLS_Bitacora

#Region "HIDE CONSTRUCTOR"

        Public Sub New()
        End Sub


#End Region


#Region "ENTITY SECTION"

        ''' <summary>
        ''' Returns Nothing when the query gives a null table or no rows; if several rows come back,
        ''' only the first is mapped.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Id As Int32) As CLS_Bitacora_Info

            Dim objResult As CLS_Bitacora_Info = Nothing

            Try

                Dim dtResult As DataTable = SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(ag.ec(1335869031), Id), [GLOBAL].CONFIG.SystemConnectionString)

                If dtResult IsNot Nothing AndAlso dtResult.Rows.Count > 0 Then

                    objResult = GetEntityObject(dtResult.Rows(0))

                End If

            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335869113), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try

            Return objResult

        End Function

        ''' <summary>
        ''' Returns Nothing for a Nothing row. A column holding DBNull leaves its property at
        ''' whatever value new CLS_Bitacora_Info gives it, while a column missing from the row makes
        ''' the indexer throw, and that error is rewrapped below.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Row As DataRow) As CLS_Bitacora_Info

            Dim objResult As CLS_Bitacora_Info = Nothing

            Try

                If Row IsNot Nothing Then

                    objResult = New CLS_Bitacora_Info

                    With objResult
                        If Not IsDBNull(Row(ag.ec(1335841986))) Then
                            .Id = CType(Row(ag.ec(1335841986)), Integer)
                        End If

                        If Not IsDBNull(Row(ag.ec(1335869073))) Then
                            .LogDate = CType(Row(ag.ec(1335869073)), Date)
                        End If
                        If Not IsDBNull(Row(ag.ec(1335869059))) Then
                            .LogType = CType(Row(ag.ec(1335869059)), Int32)
                        End If
                        ' Message has no DBNull check because DBNull.Value.ToString returns an
                        ' empty string, so a null message becomes "" after Trim.
                        .Message = Row(ag.ec(1335869172)).ToString.Trim()

                        If Not IsDBNull(Row(ag.ec(1335830906))) Then
                            .UserId = CType(Row(ag.ec(1335830906)), Integer)
                        End If
                    End With

                End If

            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335869113), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try

            Return objResult

        End Function

#End Region

#Region "INSERT DATA"

        ''' <summary>
        ''' The first two appends build the column part from the same keys used to read the row
        ''' columns, and the last two append the matching values in the same order: LogDate through
        ''' Format with a fixed pattern, Message through Funciones.sqlEscape, and LogType and UserId
        ''' as plain numbers. A Nothing argument fails on the first property access and comes back
        ''' as the wrapped exception.
        ''' </summary>
        Public Shared Function GetInsertScript(ByVal Bitacora As CLS_Bitacora_Info) As String
            Dim StrResult As String = String.Empty
            Try
                Dim sb As New Text.StringBuilder

                sb.Append(String.Format(ag.ec(1335869157), ag.ec(1335869073), ag.ec(1335869172), ag.ec(1335869059)))
                sb.Append(String.Format(ag.ec(1335771450), ag.ec(1335830906)))

                sb.Append(String.Format(ag.ec(1335771436), Format(Bitacora.LogDate, ag.ec(1335838185)),
                                                        Funciones.sqlEscape(Bitacora.Message),
                                                        Bitacora.LogType))
                sb.Append(String.Format(ag.ec(1335771405), Bitacora.UserId))

                StrResult = sb.ToString

            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771518), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
            Return StrResult
        End Function
        ''' <summary>
        ''' The scalar result is converted with CType. A Nothing result becomes 0, while a DBNull or
        ''' non-numeric result fails the cast and is rewrapped.
        ''' </summary>
        Public Shared Function Insert(ByVal Bitacora As CLS_Bitacora_Info) As Int32
            Try
                If Bitacora IsNot Nothing Then
                    Dim InsertResult As Int32

                    InsertResult = CType(SQL.SQLDisconectedSchema.ExecuteScalar(String.Format(ag.ec(1335771478), GetInsertScript(Bitacora)), [GLOBAL].CONFIG.SystemConnectionString), Int32)
                    Return InsertResult
                Else
                    ' This throw is caught by the Catch of this same method, so a Nothing argument
                    ' reaches the caller wrapped in the general insert error message.
                    Throw New Exception(ag.ec(1335771577))
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771637), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

#End Region

#Region "UPDATE DATA"
        ''' <summary>
        ''' The three appends after the first reuse one format string for the remaining columns. Id
        ''' is placed only in the final piece and is not among the columns being set.
        ''' </summary>
        Public Shared Function GetUpdateScript(ByVal Bitacora As CLS_Bitacora_Info) As String
            Dim StrResult As String = String.Empty
            Try
                Dim sb As New Text.StringBuilder

                ' LogDate is written with the same fixed format pattern as in GetInsertScript.
                sb.Append(String.Format(ag.ec(1335771606), ag.ec(1335869073), Format(Bitacora.LogDate, ag.ec(1335838185))))
                sb.Append(String.Format(ag.ec(1335771182), ag.ec(1335869172), Funciones.sqlEscape(Bitacora.Message)))
                sb.Append(String.Format(ag.ec(1335771182), ag.ec(1335869059), Bitacora.LogType))
                sb.Append(String.Format(ag.ec(1335771182), ag.ec(1335830906), Bitacora.UserId))
                sb.Append(String.Format(ag.ec(1335771162), Bitacora.Id))
                StrResult = sb.ToString
            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771137), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
            Return StrResult
        End Function
        ''' <summary>
        ''' Works like Insert and reuses the same null-argument and failure message keys, so a
        ''' failed update reports the same text as a failed insert.
        ''' </summary>
        Public Shared Function Update(ByVal Bitacora As CLS_Bitacora_Info) As Int32
            Try
                If Bitacora IsNot Nothing Then
                    Dim UpdateResult As Int32

                    UpdateResult = CType(SQL.SQLDisconectedSchema.ExecuteScalar(String.Format(ag.ec(1335771225), GetUpdateScript(Bitacora)), [GLOBAL].CONFIG.SystemConnectionString), Int32)
                    Return UpdateResult
                Else
                    Throw New Exception(ag.ec(1335771577))
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format(ag.ec(1335771637), ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

#End Region

    End Class

End Namespace
