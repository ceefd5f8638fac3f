' Runs SQL Server commands with optional named parameters, each call opening its own SqlConnection
' from ConnectionString and closing it before returning. ExecuteNonQuery, ExecuteScalar and
' ExecuteDatatable share one pattern: open the connection, build the SqlCommand, attach parameters
' through ExecuteParams, run it, then close and dispose in Finally. ConnectionString comes from
' the global configuration at construction when that is set, and can be replaced afterwards.
Imports System.Data
Imports System.Data.SqlClient
Public Class CLS_BaseDataObject
    Public Sub New()
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub
    Public Property ConnectionString As String
    ''' <summary>
    ''' Returns the affected-row count reported by SqlCommand.ExecuteNonQuery; a Nothing ParamNames
    ''' runs the command without parameters.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As Integer
        Dim cnn As New SqlConnection(ConnectionString)
        cnn.Open()

        Dim cmd As New SqlCommand(CommandText, cnn)
        Dim result As Integer
        Try
            cmd.CommandTimeout = 120
            If (ParamNames IsNot Nothing) Then ExecuteParams(cmd, ParamNames, ParamValues)

            ' If the command throws, the Finally block below still closes and disposes.
            result = cmd.ExecuteNonQuery()

        Finally
            cnn.Close()
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the first column of the first row, Nothing when there are no rows, or DBNull.Value
    ''' when that cell is null.
    ''' </summary>
    Public Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As Object
        Dim cnn As New SqlConnection(ConnectionString)
        cnn.Open()

        Dim cmd As New SqlCommand(CommandText, cnn)
        Dim result As Object = Nothing
        Try
            cmd.CommandTimeout = 120
            If (ParamNames IsNot Nothing) Then ExecuteParams(cmd, ParamNames, ParamValues)

            result = cmd.ExecuteScalar()

        Finally
            cnn.Close()
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
        End Try
        Return result
    End Function
    Public Function ExecuteDatatable(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As DataTable
        Dim dtb As New DataTable
        Dim cnn As New SqlConnection(ConnectionString)
        cnn.Open()
        Dim cmd As New SqlCommand(CommandText, cnn)
        ' Set to 480 seconds, four times the 120 set for ExecuteNonQuery and ExecuteScalar.
        cmd.CommandTimeout = 480
        If (ParamNames IsNot Nothing) Then ExecuteParams(cmd, ParamNames, ParamValues)
        ' Fill finds the connection already open and leaves it open, so the Finally block is what
        ' closes it.
        Dim dpt As New SqlDataAdapter(cmd)
        Try
            dpt.Fill(dtb)
        Finally
            cnn.Close()
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If dpt IsNot Nothing Then
                dpt.Dispose()
            End If
        End Try
        Return dtb
    End Function

    Private Sub ExecuteParams(ByVal cmd As SqlCommand, ByVal ParamNames As String(), ByVal ParamValues As Object())
        ' Pairs values by index, ParamNames(i) with ParamValues(i). When the lengths differ
        ' nothing is added and the command runs without parameters, and a Nothing ParamValues
        ' throws NullReferenceException here.
        If ParamNames.Length = ParamValues.Length Then
            For index As Integer = 0 To ParamNames.Length - 1
                cmd.Parameters.AddWithValue(ParamNames(index), ParamValues(index))
            Next
        End If
    End Sub

End Class
