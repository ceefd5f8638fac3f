Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DORVOVIK.DataLayer
''' <summary>
''' Keeps a per-machine count of failed login attempts in LOCK_TABLE, keyed by the MAC_EQUIPO text.
''' Every public method catches any error, including its own invalid-connection exception, and
''' throws a new plain Exception whose message ends with the original message. The original
''' exception's type and stack trace are not carried along.
''' </summary>
Public Class CLS_LockTable

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA.TABLES for a table named LOCK_TABLE. The name is matched without
    ''' regard to schema, so such a table in any schema of the database counts.
    ''' </summary>
    Public Shared Function ExitsTable() As Boolean
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            ' A null or empty connection string is rejected here. The Catch below rewraps this
            ' exception, so the caller sees the outer message followed by "Cadena de conexión
            ' inválida...".
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                Dim sql As New StringBuilder("SELECT CASE")
                sql.AppendLine()
                sql.AppendLine("     WHEN EXISTS")
                sql.AppendLine("         (SELECT TABLE_NAME AS 'NAME' FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'LOCK_TABLE')")
                sql.AppendLine("         THEN 1")
                sql.AppendLine("     ELSE 0 END AS 'EXITS'")

                ' The CASE query always yields 1 or 0, so CBool gives True for 1 and False for 0.
                Return CBool(SqlHelper.ExecuteScalar(sql.ToString, conn_string))
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al comprobar la existencia de la tabla LOCK_TABLE.  Detalle: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns NUM_INCORRECT from the first row for the MAC, or 0 when no row exists. A new machine
    ''' therefore reads as zero failures without needing a row.
    ''' </summary>
    Public Shared Function GetLoginRetries(MAC As String) As Integer
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM LOCK_TABLE WHERE MAC_EQUIPO = '{0}'", SqlText(MAC)), conn_string)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' If NUM_INCORRECT holds NULL, CInt throws on the DBNull value. The Catch then
                    ' reports that as a retrieval error.
                    Return CInt(dt.Rows(0)("NUM_INCORRECT"))
                Else
                    Return 0
                End If
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al comprobar el numero de intentos fallidos de inicio de sesión.  Detalle: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether at least one LOCK_TABLE row matches the MAC. IncreaseLoginRetries and
    ''' ResetLoginRetries use it to choose between UPDATE and INSERT.
    ''' </summary>
    Private Shared Function Lock_tableExists(MAC As String) As Boolean
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM LOCK_TABLE WHERE MAC_EQUIPO = '{0}'", SqlText(MAC)), conn_string)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al verificar la existencia de un registro de Look_Table.  Detalle: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a single row with the given starting count. It returns True only when the database
    ''' reports at least one affected row.
    ''' </summary>
    Private Shared Function Lock_InsertReg(MAC As String, Info_Equipo As String, incorrectVal As Integer) As Boolean
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                If SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO LOCK_TABLE (NUM_INCORRECT, MAC_EQUIPO, INFO_EQUIPO) VALUES ({0},'{1}','{2}')", incorrectVal, SqlText(MAC), SqlText(Info_Equipo)), conn_string) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al insertar un nuevo registro en la tabla LOCK_TABLE.  Detalle: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds one failure for the MAC. If a row exists it is updated in place: a stored 2 becomes 3.
    ''' If no row exists, a new row starting at 1 is inserted, so the first failure reads back as 1
    ''' from GetLoginRetries.
    ''' </summary>
    Public Shared Function IncreaseLoginRetries(MAC As String, Info_Equipo As String) As Boolean
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                If Lock_tableExists(MAC) Then
                    ' The increment happens inside the UPDATE statement instead of reading and
                    ' rewriting the value. It applies to every row whose MAC_EQUIPO matches.
                    If SqlHelper.ExecuteNonQuery(String.Format("UPDATE LOCK_TABLE SET NUM_INCORRECT = NUM_INCORRECT + 1 WHERE MAC_EQUIPO = '{0}'", SqlText(MAC)), conn_string) > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If Lock_InsertReg(MAC, Info_Equipo, 1) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al aumentar una unidad más a tu cuenta de intentos fallidos de inicio de sesión.  Detalle: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the count to 0 for the MAC. When the MAC has no row yet, a row with count 0 is
    ''' inserted, storing Info_Equipo for that machine.
    ''' </summary>
    Public Shared Function ResetLoginRetries(MAC As String, Info_Equipo As String) As Boolean
        Try
            Dim conn_string As String = get_DbMinetraConnectionString()
            If conn_string IsNot Nothing AndAlso Not String.IsNullOrEmpty(conn_string) Then
                If Lock_tableExists(MAC) Then
                    If SqlHelper.ExecuteNonQuery(String.Format("UPDATE LOCK_TABLE SET NUM_INCORRECT = 0 WHERE MAC_EQUIPO = '{0}'", SqlText(MAC)), conn_string) > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If Lock_InsertReg(MAC, Info_Equipo, 0) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Throw New Exception("Cadena de conexión inválida...")
            End If
        Catch ex As Exception
            Throw New Exception("Error al resetear tu cuenta de intentos fallidos de inicio de sesión.  Detalle: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the connection source from a global flag. When LoadFromDbMinetra is set, the
    ''' corporate configuration's string is used; otherwise CONN_STRING_PASS is used.
    ''' </summary>
    Private Shared Function get_DbMinetraConnectionString() As String
        If [GLOBAL].LoadFromDbMinetra Then
            Return [GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        Else
            Return [GLOBAL].CONFIG.CONN_STRING_PASS
        End If
    End Function

    ''' <summary>
    ''' Turns a null value into an empty string and doubles each single quote, so the value can sit
    ''' inside a quoted SQL literal. For example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

End Class
End Namespace
