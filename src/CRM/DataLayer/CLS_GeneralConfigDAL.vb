Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace CRM.DataLayer

    ''' <summary>
    ''' Data access for the general CRM settings record: the next customer code and the front
    ''' replication flag.
    ''' </summary>
    Public Class CLS_GeneralConfigDAL
        Public Const BookName As String = "CRM_GeneralConfig"

        ''' <summary>
        ''' Reads only the first row. An empty table returns a new CLS_GeneralConfigInfo with
        ''' default values instead of Nothing, so callers get an object unless an exception is
        ''' thrown.
        ''' </summary>
        Public Shared Function GetEntityObject() As CLS_GeneralConfigInfo
            Dim Result As CLS_GeneralConfigInfo = Nothing
            Try
                ' The table name is looked up at run time from the book key, and the same key is
                ' passed to InsertinBook and UpdateinBook, so reads and writes go through one
                ' mapping. A null or empty name goes to the Throw below instead of running a
                ' query.
                Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(ag.ec(1335821401))
                If Not String.IsNullOrEmpty(TableName) Then
                    ' The resolved name is put into the query text with String.Format and run on
                    ' SystemConnectionString. The query decides which rows come back, and only row
                    ' 0 is used.
                    Dim dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format(ag.ec(1335821377), TableName), SystemConnectionString)
                    ' A Nothing table and a table with zero rows take the same path and both give
                    ' a default object.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Result = GetEntityObject(dt.Rows(0))
                    Else
                        Result = New CLS_GeneralConfigInfo
                    End If
                Else
                    ' This exception is caught by the Catch below and wrapped again, so the caller
                    ' sees this message inside the outer message.
                    Throw New Exception(String.Format(ag.ec(1335851726), ag.ec(1335821401)))
                End If
            Catch ex As Exception
                ' Every failure in the Try goes through here, including errors wrapped by
                ' GetEntityObject(Row). Each one is written to the console and thrown again as a
                ' new Exception; only the message text of the first exception is kept.
                Dim ErrMsg As String = String.Format(ag.ec(1335821563), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            ' This line runs only when nothing was thrown, and both branches above set Result, so
            ' the caller never receives Nothing from here.
            Return Result
        End Function

        ''' <summary>
        ''' Builds one object from a single row and throws on a Nothing row. Each column is read by
        ''' name, so a row without one of these columns raises an error, which the Catch wraps.
        ''' </summary>
        Public Shared Function GetEntityObject(Row As DataRow) As CLS_GeneralConfigInfo
            Dim Result As CLS_GeneralConfigInfo = Nothing
            Try
                If Row IsNot Nothing Then
                    Dim GeneralCfg As New CLS_GeneralConfigInfo
                    With GeneralCfg
                        ' When the value is DBNull, Id keeps the class default.
                        If Not IsDBNull(Row(ag.ec(1335849447))) Then
                            .Id = CInt(Row(ag.ec(1335849447)))
                        End If
                        ' A DBNull code becomes an empty string.
                        .ClientNextCode = Row(ag.ec(1335821514)).ToString.Trim
                        ' Only the value 1 turns AllowFrontReplication on. DBNull, 0 or any other
                        ' number leave it at the class default.
                        If Not IsDBNull(Row(ag.ec(1335822133))) AndAlso Row(ag.ec(1335822133)) = 1 Then
                            .AllowFrontReplication = True
                        End If

                    End With
                    Result = GeneralCfg
                Else
                    Throw New Exception(ag.ec(1335822110))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335822175), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Unlike Update, Id is not among the fields sent; only the code and the flag are written.
        ''' The return value is whatever InsertinBook returns.
        ''' </summary>
        Public Shared Function Insert(GeneralCfg As CLS_GeneralConfigInfo) As Integer
            Dim Result As Integer
            Try
                If GeneralCfg IsNot Nothing Then
                    With GeneralCfg
                        Dim Valores As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335821514), .ClientNextCode, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        ' Written as 1 or 0 to match the read in GetEntityObject, which treats
                        ' only 1 as true.
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335822133), CStr(IIf(.AllowFrontReplication, 1, 0)), eBOOK.DataLayer.ModEnums.FieldType.Numero))

                        Result = eBOOK.DataLayer.Functions.InsertinBook(ag.ec(1335821401), Valores, Nothing)
                    End With
                Else
                    ' Insert and Update use the same message for a Nothing argument, but each
                    ' wraps it in a different format, so the final text shows which operation
                    ' failed.
                    Throw New Exception(ag.ec(1335822262))
                End If
            Catch ex As Exception
                Dim ErrMsg As String = String.Format(ag.ec(1335822335), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Id is sent both as a field and as the row key passed to UpdateinBook.
        ''' </summary>
        Public Shared Function Update(GeneralCfg As CLS_GeneralConfigInfo) As Integer
            Dim Result As Integer
            Try
                If GeneralCfg IsNot Nothing Then
                    With GeneralCfg
                        Dim Valores As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        ' Each value is sent as a string, and its field type says how to write it.
                        ' For example, Id 5, ClientNextCode "C0010" and AllowFrontReplication True
                        ' become "5", "C0010" and "1".
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335849447), CStr(.Id), eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335821514), .ClientNextCode, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        Valores.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(ag.ec(1335822133), CStr(IIf(.AllowFrontReplication, 1, 0)), eBOOK.DataLayer.ModEnums.FieldType.Numero))

                        ' The same Id value is also passed here as the key argument. The method
                        ' returns the result of UpdateinBook without changing it.
                        Result = eBOOK.DataLayer.Functions.UpdateinBook(ag.ec(1335821401), Valores, Nothing, .Id)
                    End With
                Else
                    Throw New Exception(ag.ec(1335822262))
                End If
            Catch ex As Exception
                ' This format key is different from the one in Insert, so the rethrown message
                ' tells an update failure apart from an insert failure.
                Dim ErrMsg As String = String.Format(ag.ec(1335822295), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function

    End Class
End Namespace
