Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.CORP.EntityObjects

Namespace DORVOVIK.DataLayer
''' <summary>
''' Reads and saves project permissions for a user identified by Iniciales. The three read methods
''' share the query SELECT_PROJECT_PERMISSIONS and differ only in the shape of the result: a
''' Hashtable, a tuple list, or a list of CLS_ProjectPermission_Info.
''' </summary>
Public Class CLS_ProjectPermit
    
    ''' <summary>
    ''' This property is set only by the default constructor, and only when the config exists and
    ''' its string is non-empty. Otherwise it stays Nothing.
    ''' </summary>
    Public Property ConnectionString As String

#Region " Constructor "
    ' Constructor por defecto 
    Public Sub New()
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString) Then
                Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString
            End If
        End If
    End Sub
#End Region

#Region " Methods "

#Region " Obsoletos "

    ''' <summary>
    ''' Public entry point that delegates directly to the Hashtable-based reader.
    ''' </summary>
    Public Function GetProjectPermitions(ByVal Iniciales As String) As Hashtable
        Return GetProjectPermitionsDBOBSOLETO(Iniciales)
    End Function

    Private Function GetProjectPermitionsDBOBSOLETO(ByVal iniciales As String) As Hashtable
        Dim permissions As New Hashtable
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(
            String.Format(CORP.SQL.SELECT_PROJECT_PERMISSIONS, Replace(iniciales, "'", "''")), Me.ConnectionString)
        ' Verificacion
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each row As DataRow In dt.Rows
                ' Each entry is keyed by permission index. Hashtable.Add throws on a repeated key,
                ' so two rows with the same index make the whole call fail. A null Permit is
                ' stored as False.
                permissions.Add(row(CORP.SCRIPTS.F_PermissionIndex),
                                IIf(Not IsDBNull(row(DORVOVIK.SCRIPTS.F_Permit)),
                                    row(DORVOVIK.SCRIPTS.F_Permit), False))
            Next
        End If
        ' Retornamos los permisos del usuario
        Return permissions
    End Function
#End Region

#Region " Vigentes "
    Public Function GetProjectPermitionsDbMinetra(ByVal Iniciales As String) As List(Of (PermisionIndex As String, Permit As Boolean, SystemMinetra As Integer))
        ' Unlike the Hashtable reader, this list keeps rows with repeated indexes. A null Permit
        ' becomes False and a null Cfd_Id becomes 99. The index is converted to a string with
        ' CStr.
        Dim permissions As New List(Of (String, Boolean, Integer))
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(
            String.Format(CORP.SQL.SELECT_PROJECT_PERMISSIONS, Replace(Iniciales, "'", "''")), Me.ConnectionString)

        ' Verificacion
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each row As DataRow In dt.Rows
                permissions.Add((CStr(row(CORP.PROCNASA.SCRIPTS.F_Per_Index)),
                                 CBool(If(Not IsDBNull(row(DORVOVIK.SCRIPTS.F_Permit)), row(DORVOVIK.SCRIPTS.F_Permit), False)),
                                 CInt(If(Not IsDBNull(row(DORVOVIK.SCRIPTS.F_Cfd_Id)), row(DORVOVIK.SCRIPTS.F_Cfd_Id), 99))))
            Next
        End If

        ' Retornamos los permisos del usuario
        Return permissions
    End Function
#End Region

    Public Function GetProjectPermissions(ByVal Iniciales As String) As List(Of CLS_ProjectPermission_Info)
        Try
            Dim Permissions As New List(Of CLS_ProjectPermission_Info)
            ' The query runs only when ConnectionExistsDbMinetra equals eBoolean.TRUE and the
            ' initials are not blank. Otherwise an empty list is returned, never Nothing.
            If LORVAVEX.PROCNASA.GLOBAL.ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE AndAlso
                Not String.IsNullOrWhiteSpace(iniciales) Then

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(
                    String.Format(CORP.SQL.SELECT_PROJECT_PERMISSIONS, Replace(iniciales, "'", "''")), Me.ConnectionString)

                ' Verificacion
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        Dim Permiso = GetProjectPermission(row)
                        Permissions.Add(Permiso)
                    Next
                End If
            End If

            ' Retornamos los permisos del usuario
            Return Permissions

        Catch ex As Exception
            ' The wrapped exception keeps only the message text of the original error.
            Throw New Exception(String.Format(CORP.MESSAGES.EXCEPTION_GET_DATATABLE, ex.Message))
        End Try
    End Function

    Public Function SaveProjectPermitions(ByVal Iniciales As String,
                                          ByVal ProjectPermitions As Hashtable) As Boolean
        ' For each key, four statements are appended in order: delete, insert with 1 or 0, commit,
        ' then update. All keys run in one ExecuteNonQuery batch. Each key is cast to Integer, so
        ' a non-integer key throws. For example, {4: True} writes item 4 with 1.
        Dim sql As New StringBuilder
        For Each item As Integer In ProjectPermitions.Keys
            sql.AppendLine(String.Format(DORVOVIK.SQL.X_DELETE_PROJECT_PERMISSA, Replace(Iniciales, "'", "''"), item))
            sql.AppendLine(String.Format(DORVOVIK.SQL.Y_INSERT_PROJECT_PERMISA,
                                         IIf(CBool(ProjectPermitions(item)), 1, 0), Replace(Iniciales, "'", "''"), item))
            sql.AppendLine(String.Format(DORVOVIK.SQL.Z_COMMIT_PROJECT_PERMISA))
            sql.AppendLine(String.Format(DORVOVIK.SQL.A_BEGIN_UPDATE_PROJECT_PERMISA,
                                         Replace(Iniciales, "'", "''"), item, IIf(CBool(ProjectPermitions(item)), 1, 0)))
        Next
        SqlHelper.ExecuteNonQuery(sql.ToString, Me.ConnectionString)
        ' Returns True whenever the batch runs without an exception. Errors are not caught here
        ' and reach the caller directly.
        Return True
    End Function

    Public Function GetProjectPermission(RowPermission As DataRow) As CLS_ProjectPermission_Info
        Try
            ' Every column is optional. A DBNull leaves that property at its default, so a sparse
            ' row still yields an object.
            Dim Permiso = New CLS_ProjectPermission_Info
            With Permiso
                If Not IsDBNull(RowPermission(DORVOVIK.SCRIPTS.F_Id)) Then
                    .Id = CInt(RowPermission(DORVOVIK.SCRIPTS.F_Id))
                End If
                If Not IsDBNull(RowPermission(CORP.SCRIPTS.F_Iniciales)) Then
                    .Iniciales = CStr(RowPermission(CORP.SCRIPTS.F_Iniciales))
                End If
                If Not IsDBNull(RowPermission(CORP.SCRIPTS.F_License)) Then
                    .License = CStr(RowPermission(CORP.SCRIPTS.F_License))
                End If
                If Not IsDBNull(RowPermission(CORP.PROCNASA.SCRIPTS.F_Per_Level)) Then
                    .Nivel = CInt(RowPermission(CORP.PROCNASA.SCRIPTS.F_Per_Level))
                End If
                If Not IsDBNull(RowPermission(DORVOVIK.SCRIPTS.F_Permit)) Then
                    .Permit = CBool(RowPermission(DORVOVIK.SCRIPTS.F_Permit))
                End If
                If Not IsDBNull(RowPermission(CORP.SCRIPTS.F_ProjectKey)) Then
                    .ProjectKey = CStr(RowPermission(CORP.SCRIPTS.F_ProjectKey))
                End If
                If Not IsDBNull(RowPermission(CORP.SCRIPTS.F_Replicated)) Then
                    .Replicated = CBool(RowPermission(CORP.SCRIPTS.F_Replicated))
                End If
            End With
            Return Permiso
        Catch ex As Exception
            ' Any failed conversion, such as a non-numeric level, is reported through the
            ' convert-primitive template.
            Throw New Exception(String.Format(CORP.PROCNASA.MESSAGES.EXCEPTION_CONVERT_PRIMITIVE_TO_USER, ex.Message))
        End Try
    End Function

#End Region

End Class
End Namespace
