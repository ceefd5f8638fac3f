Imports LORVAVEX.PROCNASA.DataAccess

Namespace DORVOVIK.DataLayer
''' <summary>
''' Reads permissions by group code or by project key against the DbMinetra connection and returns
''' each result as a Hashtable.
''' </summary>
Public Class CLS_ProjectPermitGroup

#Region "Constructor"

    Public Property ConnectionString As String

    Public Sub New()

        If Not LORVAVEX.PROCNASA.GLOBAL.CONFIG_CORP Is Nothing Then

            ' The connection string is assigned only when CONFIG_CORP exists and DbMinetraServer
            ' is non-empty. Otherwise ConnectionString stays Nothing.
            If Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraServer) Then

                Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString

            End If
        End If

    End Sub

#End Region

    Public Function GetProjectPermissions(ByVal GroupCode As String) As Hashtable

        Dim permissions As New Hashtable
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(
            String.Format(
                DORVOVIK.SQL.SELECT_PROJECT_PERMISSIONS_BY_GROUP,
                Replace(GroupCode, "'", "''")),
            Me.ConnectionString)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

            For Each row As DataRow In dt.Rows

                ' Keys are permission indexes, and Hashtable.Add throws on a repeated index. A
                ' null Permit becomes False.
                permissions.Add(row(CORP.SCRIPTS.F_PermissionIndex),
                                If(Not IsDBNull(row(DORVOVIK.SCRIPTS.F_Permit)),
                                    row(DORVOVIK.SCRIPTS.F_Permit), False))

            Next

        End If

        ' Retornamos los permisos del grupo
        Return permissions

    End Function

    ''' <summary>
    ''' Has no declared return type, so the result is typed as Object. Entries are keyed by
    ''' permission description, so two rows with the same description make Add throw, and the error
    ''' is wrapped below.
    ''' </summary>
    Public Function GetPermissionsByProject(ProjectKey As String)

        Dim oHasTable = New Hashtable

        Try

        Dim oDataRow As DataRow
        Dim oDataTable = SqlHelper.ExecuteDatatable(String.Format(DORVOVIK.SQL.SELECT_PERMISSIONS_BY_PROJECTKEY, Replace(ProjectKey, "'", "''")), ConnectionString)

        If oDataTable IsNot Nothing AndAlso oDataTable.Rows.Count > 0 Then
            For Each oDataRow In oDataTable.Rows
                oHasTable.Add(oDataRow(CORP.PROCNASA.SCRIPTS.F_Per_Descripcion), If(Not IsDBNull(oDataRow(DORVOVIK.SCRIPTS.F_Permit)), oDataRow(DORVOVIK.SCRIPTS.F_Permit), False))
            Next
        End If
        Return oHasTable

        Catch ex As Exception

            Throw New Exception(String.Format(DORVOVIK.PROCNASA.MESSAGES.SELECT_GROUPS_BY_PROJECTKEY_EXCEPTION, ex.Message))

        End Try

    End Function

End Class
End Namespace
