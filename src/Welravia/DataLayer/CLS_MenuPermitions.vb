Imports System.Text
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Namespace Welravia.DataLayer
''' <summary>
''' Builds T-SQL text for reading and writing menu permissions at user, position and group level,
''' and runs it through SqlHelper's ExecuteNonQuery and ExecuteDatatable against ConnectionString.
''' Every string value passes through SqlText before it is placed inside a quoted literal.
''' Single-item writes call one Usp_Save procedure each, while the DataTable overload sends one
''' batch that deletes and reinserts a user's rows. GetAllUserPermitions merges user, position and
''' group results itself; the v2 and Menu variants pass everything to one procedure. Group
''' membership and the menu catalog are read through separate CONFIG connection strings rather than
''' ConnectionString.
''' </summary>
Public Class CLS_MenuPermitions

    ''' <summary>
    ''' ConnectionString is only filled when CONFIG is set; otherwise it stays Nothing until
    ''' assigned, and every method except GetGroupUser and GetMenuAll needs it.
    ''' </summary>
    Sub New()
        If Not CONFIG Is Nothing Then
            Me.ConnectionString = CONFIG.WelraviaConnectionString

        End If
    End Sub

    Sub New(ByVal ConnectionString As String)
        Me.ConnectionString = ConnectionString
    End Sub

    Private FCadenaconexion As String
    Property ConnectionString() As String
        Get
            Return FCadenaconexion
        End Get
        Set(ByVal Value As String)
            FCadenaconexion = Value
        End Set
    End Property

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted T-SQL literal, e.g. O'Neil
    ''' becomes O''Neil. Nothing stays Nothing, which string interpolation renders as empty text,
    ''' giving ''.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns True whenever ExecuteNonQuery does not throw, so the result carries no outcome from
    ''' the procedure. Initials are not trimmed here, unlike the position and group variants.
    ''' </summary>
    Function SaveMenuPermition(Initials As String, ItemId As Integer, Permition As Boolean) As Boolean
        Dim sql As String = ""

        sql = $"EXEC Usp_SaveUserPermition '{SqlText(Initials)}', {ItemId}, {IIf(Permition = True, 1, 0)}"
        ExecuteNonQuery(sql, ConnectionString)

        Return True
    End Function

    ''' <summary>
    ''' Fully replaces a user's rows in XIClientMenuPermissions in one batch. tipo 1, 2 and 3 choose
    ''' the label (User, Position, Group) and the column name used against XICeroMenuPermissions;
    ''' any other tipo leaves both empty.
    ''' </summary>
    Function SaveMenuPermition(Initials As String, Data As DataTable, tipo As Integer) As Boolean
        Dim script As StringBuilder
        Dim sqlItem As String = String.Empty
        Dim permitir As String = String.Empty

        If tipo = 1 Then
            sqlItem = "User"
            permitir = "INI"
        End If
        If tipo = 2 Then
            sqlItem = "Position"
            permitir = "PCD"
        End If
        If tipo = 3 Then
            sqlItem = "Group"
            permitir = "GCD"
        End If


        ' The delete comes first so the inserts that follow replace, rather than add to, the
        ' existing rows; the whole script is sent in a single ExecuteNonQuery call.
        script = New StringBuilder($"DELETE FROM XIClientMenuPermissions Where XIInitials ='{SqlText(Initials)}'")
        script.AppendLine()
        script.AppendLine("    --check for existing -- delete --")
        script.AppendLine("SET NOCOUNT ON")
        Dim activo As Integer = 0
        ' With an empty table only the delete and the XICeroMenuPermissions statements run.
        For Each row As DataRow In Data.Rows
            script.AppendLine("--remove existing")

            activo = 0
            If Convert.ToBoolean(row("ApplyPermition")) Then
                activo = 1
            End If

            ' NOMCODIGO is converted to Int32, so a non-numeric value throws before anything is
            ' sent. Example: NOMCODIGO 12, ApplyPermition True, Initials ABC gives VALUES (12
            ' ,'ABC',1).
            script.AppendLine($"INSERT INTO XIClientMenuPermissions(NOMCodigo, XIInitials, XPermitted) VALUES ({Convert.ToInt32(row("NOMCODIGO"))} ,'{SqlText(Initials)}',{activo})")
        Next

        script.AppendLine()
        ' The if not exists guard keeps repeated saves from adding a second marker row for the
        ' same label.
        script.AppendLine($"if not exists(select * from XICeroMenuPermissions where Xinitials = '{sqlItem}') Insert into XICeroMenuPermissions select 1, '{sqlItem}', {permitir}")
        script.AppendLine()
        ' Since is stamped with the server time from Getdate().
        script.AppendLine($"    update XICeroMenuPermissions set XType = '{sqlItem}', XInitials = '{SqlText(Initials)}', Since = Getdate() where Xinitials <> '{sqlItem}' and {permitir} = XInitials")
        script.AppendLine("    --no group or position or user should have CEROs ---")

        ExecuteNonQuery(script.ToString(), ConnectionString)

        Return True
    End Function

    ''' <summary>
    ''' Grants every menu entry from CLS_NIVMEN00.GetSimpleMenuTable to the user through one batch
    ''' of Usp_SaveUserPermition calls with permission 1. When that table is Nothing or empty,
    ''' nothing is sent and the function returns the default False.
    ''' </summary>
    Function ActivateMenuForUser(Initials As String) As Boolean
        Dim renglones As DataTable

        Dim oClsMen As New CLS_NIVMEN00
        oClsMen.ConnectionString = Me.ConnectionString

        renglones = oClsMen.GetSimpleMenuTable()

        If Not renglones Is Nothing AndAlso renglones.Rows.Count > 0 Then
            Dim script As New StringBuilder()
            For Each row As DataRow In renglones.Rows
                script.AppendLine($"EXEC Usp_SaveUserPermition '{SqlText(Initials)}', {row("CODIGONIVMEN")}, {1}")
            Next
            ExecuteNonQuery(script.ToString, ConnectionString)
            Return True
        End If

    End Function

    ''' <summary>
    ''' PositionCode is trimmed before escaping, so a Nothing code throws NullReferenceException.
    ''' </summary>
    Function SavePositionMenuPermition(PositionCode As String, ItemId As Integer, Permition As Boolean) As Boolean
        Dim sql As String = ""

        sql = $"EXEC Usp_SavePositionPermition '{SqlText(PositionCode.Trim)}', {ItemId}, {IIf(Permition = True, 1, 0)}"
        ExecuteNonQuery(sql, ConnectionString)

        Return True
    End Function

    Function SaveGroupMenuPermition(GroupCode As String, ItemId As Integer, Permition As Boolean) As Boolean
        Dim sql As String = ""

        sql = $"EXEC Usp_SaveGroupPermition '{SqlText(GroupCode.Trim)}', {ItemId}, {IIf(Permition = True, 1, 0)}"
        ExecuteNonQuery(sql, ConnectionString)

        Return True
    End Function

    ''' <summary>
    ''' The three single readers trim their argument; GetAllUserPermitions does not.
    ''' </summary>
    Function GetMenuPermitionsByUser(Initials As String) As DataTable
        Dim sql As String = $"EXEC Usp_GetUserPermitions '{SqlText(Initials.Trim)}'"
        Return ExecuteDatatable(sql, ConnectionString)
    End Function

    Function GetMenuPermitionByPositionCode(PositionCode As String) As DataTable
        Dim sql As String = $"EXEC Usp_GetPositionPermitions '{SqlText(PositionCode.Trim)}'"
        Return ExecuteDatatable(sql, ConnectionString)
    End Function

    Function GetMenuPermitionByGroupCode(GroupCode As String) As DataTable
        Dim sql As String = $"EXEC Usp_GetGroupPermitions '{SqlText(GroupCode.Trim)}'"
        Return ExecuteDatatable(sql, ConnectionString)
    End Function

    ''' <summary>
    ''' Runs the user and position queries, then the group query. With blank Initials the group
    ''' query uses GroupCode directly; otherwise it builds a WHERE clause from the user's groups and
    ''' passes the entire clause as one string argument.
    ''' </summary>
    Function GetAllUserPermitions(Initials As String, PositionCode As String, GroupCode As String) As DataTable
        Dim sql As String = $"EXEC Usp_GetUserPermitions '{SqlText(Initials)}'"
        Dim dtUser As DataTable = ExecuteDatatable(sql, ConnectionString)
        sql = $"EXEC Usp_GetPositionPermitions '{SqlText(PositionCode)}'"
        Dim dtPOS As DataTable = ExecuteDatatable(sql, ConnectionString)
        Dim dtGroup As DataTable
        Dim oUser As CLS_USUARIO
        Dim oGroupItem As CLS_GROUP
        Dim criteria As String

        If String.IsNullOrWhiteSpace(Initials) Then
            sql = $"EXEC Usp_GetGroupPermitions '{SqlText(GroupCode)}'"
        Else
            oUser = CLS_USUARIO.GetUsuaurioByIniciales_(Initials)
            ' Example: groups G1 and G2 give WHERE XINITIALS IN ('G1','G2'); SqlText then doubles
            ' those quotes so the procedure receives the clause text unchanged.
            criteria = "WHERE XINITIALS IN ("
            For Each oGroupItem In oUser.GroupsInfo
                criteria &= $"'{SqlText(oGroupItem.Clave)}',"
            Next
            criteria = criteria.TrimEnd(",")
            criteria &= $")"

            sql = $"EXEC Usp_GetGroupPermitions '{SqlText(criteria)}'"
        End If

        dtGroup = ExecuteDatatable(sql, ConnectionString)

        ' Position and group rows are appended onto the user table, so the result lists user rows,
        ' then position rows, then group rows, with no duplicates removed.
        Dim cnt As Integer
        cnt = dtPOS.Rows.Count
        For i = 1 To cnt
            dtUser.ImportRow(dtPOS.Rows(i - 1))
        Next
        cnt = dtGroup.Rows.Count
        For i = 1 To cnt
            dtUser.ImportRow(dtGroup.Rows(i - 1))
        Next

        Return dtUser

    End Function

    Function GetAllUserPermitionsv2(Initials As String, PositionCode As String, GroupCode As String) As DataTable
        Dim x_sql As New StringBuilder("EXEC Usp_GetUserPermitions_version2")
        x_sql.AppendLine()
        x_sql.AppendLine($"@INICPW = '{SqlText(Initials)}',")
        x_sql.AppendLine($"@PCDCPW = '{SqlText(PositionCode)}',")

        Dim dtGroup As DataTable
        If String.IsNullOrWhiteSpace(Initials) Then
            x_sql.AppendLine($"@GcdUser = '{SqlText(GroupCode)}'")
        Else
            dtGroup = GetGroupUser(Initials)

            Dim criteria As String = "WHERE XINITIALS IN ("
            For Each x_row As DataRow In dtGroup.Rows
                criteria &= $"'{SqlText(x_row("group6").ToString())}',"
            Next
            criteria = criteria.TrimEnd(",")
            criteria &= $")"

            x_sql.AppendLine($"@criteria = '{SqlText(criteria)}'")
        End If
        Return ExecuteDatatable(x_sql.ToString(), Me.ConnectionString)
    End Function

    ''' <summary>
    ''' Same construction as GetAllUserPermitionsv2, but targets Usp_GetUserPermitionsMenu.
    ''' </summary>
    Function GetAllUserPermitionsMenu(Initials As String, PositionCode As String, GroupCode As String) As DataTable
        Dim x_sql As New StringBuilder("EXEC Usp_GetUserPermitionsMenu")
        x_sql.AppendLine()
        x_sql.AppendLine($"@INICPW = '{SqlText(Initials)}',")
        x_sql.AppendLine($"@PCDCPW = '{SqlText(PositionCode)}',")

        Dim dtGroup As DataTable
        If String.IsNullOrWhiteSpace(Initials) Then
            x_sql.AppendLine($"@GcdUser = '{SqlText(GroupCode)}'")
        Else
            dtGroup = GetGroupUser(Initials)

            Dim criteria As String = "WHERE XINITIALS IN ("
            For Each x_row As DataRow In dtGroup.Rows
                criteria &= $"'{SqlText(x_row("group6").ToString())}',"
            Next
            criteria = criteria.TrimEnd(",")
            criteria &= $")"

            x_sql.AppendLine($"@criteria = '{SqlText(criteria)}'")
        End If
        Return ExecuteDatatable(x_sql.ToString(), Me.ConnectionString)
    End Function

    ''' <summary>
    ''' Uses CONFIG.CONN_STRING_PASS, not the instance ConnectionString.
    ''' </summary>
    Function GetGroupUser(INICPW As String) As DataTable
        Dim x_sql As New StringBuilder
        x_sql.AppendLine($"EXEC DME07INIC '{SqlText(INICPW)}'")

        Return ExecuteDatatable(x_sql.ToString(), CONFIG.CONN_STRING_PASS)
    End Function

    ''' <summary>
    ''' Reads from CONFIG.CONN_STRING_SIST, so it works even when ConnectionString was never set.
    ''' </summary>
    Function GetMenuAll() As DataTable
        Dim x_sql As New StringBuilder("EXEC NIVMEN00_FillAll")
        x_sql.AppendLine()
        Return ExecuteDatatable(x_sql.ToString(), CONFIG.CONN_STRING_SIST)
    End Function

End Class
End Namespace
