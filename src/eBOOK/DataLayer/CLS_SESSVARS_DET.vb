Imports Oracle.ManagedDataAccess.Client
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Namespace eBOOK.DataLayer
''' <summary>
''' Represents one SESSVARS_DET row, identified by SESSION_ID and VAR_NAME. Instance methods act on
''' the object's own properties, and every query uses [GLOBAL].CONFIG.SystemConnectionString, so
''' that configuration must be loaded first.
''' </summary>
Public Class CLS_SESSVARS_DET

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The parameters are used only for the lookup. If no row matches, Session_Id stays 0 and both
    ''' strings stay empty, rather than taking the values passed in.
    ''' </summary>
    Public Sub New(Session_Id As Integer, Var_Name As String)
        loadObject(Session_Id, Var_Name)
    End Sub

    Public Property Session_Id As Integer
    Public Property Var_Name As String = String.Empty
    Public Property Var_Value As String = String.Empty

    ''' <summary>
    ''' The values are escaped with ModFunciones.sqlEscape. Any exception is printed to the console
    ''' and turned into -1, so callers detect failure by checking for -1 rather than by catching.
    ''' </summary>
    Public Function Insert() As Integer
        Dim result As Integer = -1
        Try
            result = CInt(SqlHelper.ExecuteScalar("INSERT INTO SESSVARS_DET (SESSION_ID, VAR_NAME,VAR_VALUE) VALUES(" &
                                             Session_Id & ", " &
                                             "'" & ModFunciones.sqlEscape(Var_Name) & "', '" &
                                             ModFunciones.sqlEscape(Var_Value) & "')", [GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)
            result = -1
        End Try
        Return result
    End Function
    Public Function Update() As Integer
        Dim result As Integer = -1
        Try
            result = CInt(SqlHelper.ExecuteScalar("UPDATE SESSVARS_DET 
                                                SET 
                                                VAR_VALUE = '" & ModFunciones.sqlEscape(Var_Value) & "'
                                                    Where SESSION_ID = " & Session_Id & " and VAR_NAME like '" & Replace(Var_Name, "'", "''") & "'; SELECT @@ROWCOUNT", [GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)
            result = -1
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Uses the same session and name match as Update. It returns the number of rows deleted, or -1
    ''' on error.
    ''' </summary>
    Public Function Delete() As Integer
        Dim result As Integer = -1
        Try
            result = CInt(SqlHelper.ExecuteScalar("DELETE FROM SESSVARS_DET Where SESSION_ID = " & Session_Id & " and VAR_NAME like '" & Replace(Var_Name, "'", "''") & "'; SELECT @@ROWCOUNT", [GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)
            result = -1
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Copies only the first matching row into the properties. Errors are logged and swallowed, so
    ''' the object keeps whatever values it had before the call.
    ''' </summary>
    Private Sub loadObject(Session_Id As Integer, Var_Name As String)
        Dim t As DataTable
        Try
            t = SqlHelper.ExecuteDatatable("SELECT * FROM SESSVARS_DET where SESSION_ID = " & Session_Id & " and VAR_NAME like '" & Replace(Var_Name, "'", "''") & "'", [GLOBAL].CONFIG.SystemConnectionString)
            If Not t Is Nothing Then
                If t.Rows.Count > 0 Then
                    If Not IsDBNull(t.Rows(0)("SESSION_ID")) Then Me.Session_Id = CInt(t.Rows(0)("SESSION_ID"))
                    Me.Var_Name = t.Rows(0)("VAR_NAME").ToString.Trim
                    Me.Var_Value = t.Rows(0)("VAR_VALUE").ToString.Trim
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Builds filters from properties that differ from a blank instance. Session_Id becomes an
    ''' equality test unless it is 0. Var_Name is compared trimmed and case-insensitively, then
    ''' matched as a prefix with LIKE. Var_Value is compared exactly, then also matched as a prefix.
    ''' For example, Session_Id 12 and Var_Name "USR" give " where SESSION_ID = 12 and VAR_NAME like
    ''' 'USR%'". With no filters, every row is read. The result is Nothing for a Nothing argument,
    ''' for no rows, or on error.
    ''' </summary>
    Public Shared Function findBy(Variable As CLS_SESSVARS_DET) As CLS_SESSVARS_DET()
        Dim filter As String = String.Empty
        Try
            If Not Variable Is Nothing Then
                Dim objectBlank As New CLS_SESSVARS_DET
                If Variable.Session_Id <> objectBlank.Session_Id Then
                    If filter.Trim = String.Empty Then
                        filter += " where SESSION_ID = " & Variable.Session_Id
                    Else
                        filter += " and SESSION_ID = " & Variable.Session_Id
                    End If
                End If

                If Variable.Var_Name.Trim.ToUpper <> objectBlank.Var_Name.Trim.ToUpper Then
                    If filter.Trim = String.Empty Then
                        filter += " where VAR_NAME like '" & Replace(Variable.Var_Name, "'", "''") & "%'"
                    Else
                        filter += " and VAR_NAME like '" & Replace(Variable.Var_Name, "'", "''") & "%'"
                    End If
                End If
                If Variable.Var_Value <> objectBlank.Var_Value Then
                    If filter.Trim = String.Empty Then
                        filter += " where VAR_VALUE like '" & Replace(Variable.Var_Value, "'", "''") & "%'"
                    Else
                        filter += " and VAR_VALUE like '" & Replace(Variable.Var_Value, "'", "''") & "%'"
                    End If
                End If
                If filter.Trim <> String.Empty Then
                    filter = " " & filter
                End If

                Dim t As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM SESSVARS_DET" & filter, [GLOBAL].CONFIG.SystemConnectionString)
                If Not t Is Nothing Then
                    If t.Rows.Count > 0 Then
                        Dim rs(-1) As CLS_SESSVARS_DET
                        For Each dr As DataRow In t.Rows
                            ' The array grows by one slot per row. Each element is built through
                            ' the two-argument constructor, so each row issues its own query by
                            ' session and name.
                            ReDim Preserve rs(rs.Length)
                            rs(rs.Length - 1) = New CLS_SESSVARS_DET(CInt(dr("SESSION_ID")), dr("VAR_NAME").ToString.Trim)
                        Next
                        Return rs
                    End If
                End If
            Else
                Console.WriteLine("missing data to query variables of the session")
            End If
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Elimina todas las variables de sesion asociadas a un session_id
    ''' </summary>
    Public Shared Function ClearVariables(SessionId As Integer) As Integer
        ' Removes every variable of the session in one statement. It returns the count deleted, or
        ' -1 on error.
        Dim result As Integer = -1
        Try
            result = CInt(SqlHelper.ExecuteScalar("DELETE FROM SESSVARS_DET Where SESSION_ID = " & SessionId & "; SELECT @@ROWCOUNT", [GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("CLS_SESSVARS_DET." & ex.TargetSite.Name & " " & ex.Message)
            result = -1
        End Try
        Return result
    End Function

End Class
End Namespace
