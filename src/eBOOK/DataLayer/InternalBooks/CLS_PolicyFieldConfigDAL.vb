' Reads and writes policy field configuration rows stored in the book named by BookName, mapping
' each row to a CLS_PolicyFieldConfigInfo. GetFieldsConfiguration queries the book's header table
' for one configuration id and turns each row into an object through GetRowToObject. Insert and
' Update go the other way: they build a list of CLS_FieldValues (column, value, type) and pass it
' to InsertinBook or UpdateinBook. ClearFields deletes every row of one configuration id. Boolean
' flags are written as the text "1" or "0" and read back by comparing with "1". Each error is
' printed to the console and rethrown as a new Exception whose message wraps the original one.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper

Namespace eBook.DataLayer.InternalBooks
Public Class CLS_PolicyFieldConfigDAL
    ''' <summary>
    ''' Used both to look up the physical table through GetHeaderTableName and as the book key for
    ''' InsertinBook and UpdateinBook.
    ''' </summary>
    Public Const BookName As String = "dbCONF_CAPTURAScampos"

    Public Property ConnectionString As String
    ''' <summary>
    ''' ConnectionString stays Nothing when CONFIG is missing or has an empty connection string,
    ''' unless the caller assigns the property afterwards.
    ''' </summary>
    Sub New()
        If CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
            End If
        End If

    End Sub

    ''' <summary>
    ''' A Nothing row throws inside the Try, so its own Catch wraps it. The caller therefore sees
    ''' "No data to retrieve" nested inside the error prefix.
    ''' </summary>
    Private Function GetRowToObject(ByVal s As DataRow) As CLS_PolicyFieldConfigInfo
        Try
            If s IsNot Nothing Then
                Dim oData As New CLS_PolicyFieldConfigInfo
                With oData
                    ' ConfigurationId and Id are assigned only when the column is not DBNull;
                    ' otherwise they keep whatever value the new object already holds.
                    If Not IsDBNull(s($"{CmpPolicyFieldConfig.ConfigurationId}")) Then
                        .ConfigurationId = s($"{CmpPolicyFieldConfig.ConfigurationId}")
                    End If
                    ' DBNull.ToString gives an empty string, so a null text column becomes ""
                    ' instead of failing. Values are trimmed, which removes padding from
                    ' fixed-width columns.
                    .FieldName = s($"{CmpPolicyFieldConfig.FieldName}").ToString.Trim
                    .FieldType = s($"{CmpPolicyFieldConfig.FieldType}").ToString.Trim
                    .SectionType = s($"{CmpPolicyFieldConfig.SectionType}").ToString.Trim

                    ' Only the text "1" that Insert and Update write, after trimming, sets a flag. Any other value,
                    ' including DBNull (which becomes ""), leaves it False.
                    If s($"{CmpPolicyFieldConfig.IsCharge}").ToString.Trim = "1" Then
                        .IsCharge = True
                    End If

                    If s($"{CmpPolicyFieldConfig.IsCredit}").ToString.Trim = "1" Then
                        .IsCredit = True
                    End If

                    If s($"{CmpPolicyFieldConfig.IsGroup}").ToString.Trim = "1" Then
                        .IsGroup = True
                    End If

                    If s($"{CmpPolicyFieldConfig.IsIdCaptura}").ToString.Trim = "1" Then
                        .IsIdCaptura = True
                    End If

                    If Not IsDBNull(s($"{CmpPolicyFieldConfig.Id}")) Then
                        .Id = s($"{CmpPolicyFieldConfig.Id}")
                    End If

                End With
                Return oData
            Else
                Throw New Exception("No data to retrieve")
            End If
        Catch ex As Exception
            Dim message As String = $"Error retrieving configuration for asa {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the id is not positive, and an empty list when the query yields no
    ''' rows. Callers must handle both cases.
    ''' </summary>
    Public Function GetFieldsConfiguration(ByVal ConfigurationId As String) As List(Of CLS_PolicyFieldConfigInfo)
        Dim oList As List(Of CLS_PolicyFieldConfigInfo) = Nothing

        Try

            ' The string is converted to a number for this comparison. Non-numeric text throws
            ' here and is rethrown by the Catch below with the wrapped message.
            If ConfigurationId > 0 Then
                Dim list As List(Of CLS_PolicyFieldConfigInfo)
                Dim tablename As String = GetHeaderTableName(BookName)
                ' CDbl parses the text, and ToString with InvariantCulture writes the SQL literal
                ' without locale separators. For example, "007" becomes "7" and "12.50" becomes
                ' "12.5".
                Dim configurationValue As String = CDbl(ConfigurationId).ToString(Globalization.CultureInfo.InvariantCulture)
                Dim data As DataTable = ExecuteDatatable($"Select * from {tablename} Where {CmpPolicyFieldConfig.ConfigurationId} = {configurationValue}", ConnectionString)
                list = New List(Of CLS_PolicyFieldConfigInfo)
                If data IsNot Nothing Then
                    If data.Rows.Count > 0 Then
                        For Each s As DataRow In data.Rows

                            list.Add(GetRowToObject(s))

                        Next
                    End If

                End If

                oList = list
            End If
        Catch ex As Exception
            Dim message As String = $"Ocurrio un error recuperando las configuraciones para la sección {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try

        Return oList
    End Function

    ''' <summary>
    ''' Id is not sent, only the data columns. The flags are written as "1" or "0" text, matching
    ''' what GetRowToObject compares against.
    ''' </summary>
    Public Function Insert(ByVal PolicyFieldConfigInfo As CLS_PolicyFieldConfigInfo) As Integer

        Dim ObjValues As New List(Of CLS_FieldValues)

        With PolicyFieldConfigInfo
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.ConfigurationId}", .ConfigurationId, FieldType.Numero))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.FieldName}", .FieldName, FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.FieldType}", .FieldType, FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsCharge}", IIf(.IsCharge, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsCredit}", IIf(.IsCredit, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsGroup}", IIf(.IsGroup, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsIdCaptura}", IIf(.IsIdCaptura, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.SectionType}", .SectionType, FieldType.Texto))

        End With

        Return InsertinBook(BookName, ObjValues, Nothing)

    End Function
    ''' <summary>
    ''' Sends the same columns as Insert plus Id. The row key passed to UpdateinBook is the absolute
    ''' value of Id, while the Id column value itself is sent unchanged. For example, Id = -15
    ''' targets row 15 with -15 as the column value.
    ''' </summary>
    Public Function Update(ByVal PolicyFieldConfigInfo As CLS_PolicyFieldConfigInfo) As Long

        Dim ObjValues As New List(Of CLS_FieldValues)

        With PolicyFieldConfigInfo
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.ConfigurationId}", .ConfigurationId, FieldType.Numero))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.FieldName}", .FieldName, FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.FieldType}", .FieldType, FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsCharge}", IIf(.IsCharge, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsCredit}", IIf(.IsCredit, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsGroup}", IIf(.IsGroup, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.IsIdCaptura}", IIf(.IsIdCaptura, "1", "0"), FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.SectionType}", .SectionType, FieldType.Texto))
            ObjValues.Add(New CLS_FieldValues($"{CmpPolicyFieldConfig.Id}", .Id, FieldType.Numero))
        End With

        Return UpdateinBook(BookName, ObjValues, Nothing, Math.Abs(PolicyFieldConfigInfo.Id))

    End Function

    ''' <summary>
    ''' The Integer parameter goes straight into the delete statement. The method returns True even
    ''' when no rows match. It never returns False, because any failure is rethrown instead.
    ''' </summary>
    Public Function ClearFields(ByVal ConfigurationId As Integer) As Boolean
        Dim r As Boolean
        Try
            Dim tablename As String = GetHeaderTableName(BookName)
            ExecuteNonQuery($"Delete from {tablename} Where {CmpPolicyFieldConfig.ConfigurationId} = {ConfigurationId}", ConnectionString)
            r = True
        Catch ex As Exception
            Dim message As String = $"Ocurrio un error borrando las configuraciones {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
        Return r
    End Function
End Class
End Namespace
