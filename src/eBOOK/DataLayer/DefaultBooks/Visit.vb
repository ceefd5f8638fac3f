' Reads and writes visit records held in the table that Functions.GetHeaderTableName resolves for
' the "eVisit" book. FindBy uses a Visit as a query-by-example template and turns each row
' returned into a Visit through the DataRow constructor. GetData maps the shared column names
' IPField and UserField onto the properties, and Insert writes the same two columns. Each method
' logs the error message to the console before throwing again.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Namespace eBOOK.DataLayer.DefaultBooks
Public Class Visit
    ''' <summary>
    ''' Returns Nothing, not an empty list, when no rows match, and throws when the template is
    ''' Nothing or the book has no table name.
    ''' </summary>
    Public Shared Function FindBy(Visit As Visit) As List(Of Visit)
        Dim lista As List(Of Visit) = Nothing
        Try
            If Visit IsNot Nothing Then
                Dim TableName As String = Functions.GetHeaderTableName(BookName)
                Dim FilterString As New StringBuilder
                If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty Then
                    Dim NewVisit As New Visit
                    With Visit
                        ' A field counts as a criterion only when it differs from a new Visit's
                        ' default (0 or empty). For example, Id 0, UserId07 5 and IpAddress07 ""
                        ' give "UsuarioId7 = 5 AND Consultable = 1".
                        If .Id <> NewVisit.Id Then
                            If FilterString.ToString.Trim <> String.Empty Then
                                FilterString.Append(" AND ")
                            End If
                            FilterString.AppendFormat("Id = {0}", .Id)
                        End If
                        ' The comparison ignores case and padding, but the value is written
                        ' unchanged with single quotes doubled, so a quote inside it does not end
                        ' the SQL literal.
                        If .IpAddress07.Trim.ToUpper <> NewVisit.IpAddress07.Trim.ToUpper Then
                            If FilterString.ToString.Trim <> String.Empty Then
                                FilterString.Append(" AND ")
                            End If
                            FilterString.AppendFormat("{0} = '{1}'", IPField, .IpAddress07.Replace("'", "''"))
                        End If
                        If .UserId07 <> NewVisit.UserId07 Then
                            If FilterString.ToString.Trim <> String.Empty Then
                                FilterString.Append(" AND ")
                            End If
                            FilterString.AppendFormat("{0} = {1}", UserField, .UserId07)
                        End If
                    End With
                    ' Consultable = 1 is always added, so a template left at its defaults returns
                    ' every consultable row.
                    If FilterString.ToString.Trim <> String.Empty Then FilterString.Append(" AND ")
                    FilterString.Append("Consultable = 1")
                    Dim table As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}", TableName, FilterString.ToString), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                        Dim listafinal As New List(Of Visit)
                        For Each Row As DataRow In table.Rows
                            ' Rows whose Id is null are skipped, so the list can hold fewer items
                            ' than the table returned.
                            If Not IsDBNull(Row("Id")) Then
                                listafinal.Add(New Visit(Row))
                            End If
                        Next
                        lista = listafinal
                    End If
                Else
                    Throw New Exception("No está definido el identificador del libro.")
                End If
            Else
                Throw New Exception("No se ingresó ningún criterio de consulta.")
            End If
        Catch ex As Exception
            Console.WriteLine("Visit.FindBy : " & ex.Message)
            Throw ex
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' The book name is resolved to a physical table on each call. The column names are shared
    ''' fields, so reading and inserting always use the same columns.
    ''' </summary>
    Public Const BookName As String = "eVisit"
    Public Shared UserField As String = "UsuarioId7"
    Public Shared IPField As String = "IPAddress7"
    Public Property Id As Integer
    Public Property UserId07 As Integer
    Public Property IpAddress07 As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(Row As DataRow)
        GetData(Row)
    End Sub
    ''' <summary>
    ''' Loads the first row with the given Id. When no table name or no row is found, the properties
    ''' keep their current values.
    ''' </summary>
    Protected Overridable Sub GetData(Id As Integer)
        Try
            Dim Tablename = Functions.GetHeaderTableName(BookName)
            If Tablename IsNot Nothing AndAlso Tablename.Trim <> String.Empty Then
                Dim vDtDatatable As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Id = {1}", Tablename, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If vDtDatatable IsNot Nothing AndAlso vDtDatatable.Rows.Count > 0 Then
                    GetData(vDtDatatable.Rows(0))
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("Visit.GetData(int): " & ex.Message)
            Throw ex
        End Try
    End Sub
    Protected Overridable Sub GetData(ByVal Row As DataRow)
        Try
            If Row IsNot Nothing Then
                ' Only Id is checked for null. UserId07 is parsed from the column's text, so a
                ' null or non-numeric value makes CInt fail, and that error is wrapped below.
                If Not IsDBNull(Row("Id")) Then Id = CInt(Row("Id"))
                Me.IpAddress07 = Row(IPField).ToString.Trim
                Me.UserId07 = CInt(Row(UserField).ToString.Trim)
            Else
                Throw New Exception("ByName.GetData : La fila está vacía")
            End If
        Catch ex As Exception
            Dim Message As String = "Visit.GetData : " & ex.Message
            Console.WriteLine(Message)
            ' The new exception keeps only the prefixed message, not the original exception type.
            Throw New Exception(Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends only the IP address as text and the user id as a number. Whatever InsertinBook returns
    ''' is passed back unchanged, and this instance's Id is not updated.
    ''' </summary>
    Public Overridable Function Insert() As Integer
        Dim insertedId As Integer
        Try
            Dim vListados As New List(Of CLS_FieldValues)
            vListados.Add(New CLS_FieldValues(IPField, Me.IpAddress07, ModEnums.FieldType.Texto))
            vListados.Add(New CLS_FieldValues(UserField, CStr(UserId07), ModEnums.FieldType.Numero))
            insertedId = Functions.InsertinBook(BookName, vListados, Nothing)
        Catch ex As Exception
            ' The log line adds the name of the method where the exception arose.
            Console.WriteLine(String.Format("Visit.Insert(): {0} {1}", ex.Message, ex.TargetSite.Name))
            Throw ex
        End Try
        Return insertedId
    End Function
End Class
End Namespace
