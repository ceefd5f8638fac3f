' Stores, reads and deletes NIVMEN00 menu rows for CLS_MenuInfo entities. Each SQL statement is
' built as text and run through SqlHelper or SQLDisconectedSchema with the connection string held
' by the instance. GetInsertScript supplies the INSERT used by Insert and CreateMenuItem, and
' GetEntityObject(Row) and GetMenuInfo turn result rows back into entities for the lookup and
' search methods. Delete walks the child tree by CODPADRE before removing a row. CreateMenuItem
' derives the next sibling CODIGO, inserts the menu, grants it to users and can add option and
' file records, all inside one transaction. Where a method has an outer Try, its Catch rethrows a
' new Exception that carries only the original message text.
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.DataLayer
Namespace Welravia.DataLayer
''' <summary>
''' Holds no state besides the connection string. Most methods go through the data helpers, while
''' CreateMenuItem and GetOrderMenu work with a SqlConnection themselves.
''' </summary>
Public Class CLS_NIVMEN00

#Region " Constructor "

#Region " Public "

    ''' <summary>
    ''' Takes the connection string from the global configuration. When CONFIG is Nothing, the field
    ''' stays Nothing and every later call passes Nothing as its connection string.
    ''' </summary>
    Public Sub New()
        If PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
            _ConnectionString = PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Stores the given connection string as is, with no check for Nothing or empty text.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionString = ConnectionString
    End Sub

#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Auto-implemented property whose backing field _ConnectionString is set by the constructors
    ''' and read by most methods. FindProgramCodeItem, ExistProgramCode and RemoveMissingItem read
    ''' the property itself, which holds the same value.
    ''' </summary>
    Public Property ConnectionString As String

#End Region

#Region " Methods "

#Region " GetInsertScript "

    Public Function GetInsertScript(ByVal Menu As EntityObjects.CLS_MenuInfo) As String

        If Menu IsNot Nothing Then

            With Menu

                ' With ParentId 3, Code '1002', IsActive True and IsShortcut False, the values
                ' start 3,'1002', and ACTIVO gets 1 while ISBOTON gets 0. The closing semicolon
                ' lets CreateMenuItem append further statements in the same batch.
                Return "INSERT INTO NIVMEN00([CODPADRE],[CODIGO],[NOMBRE],[DESCRIPCIONNOM],[ACTIVO],[CODSISTEMA],[PERMITEPOST],[ISBOTON],[CODIGOPROG],[UNIQUENAME], [FECHAMODI] , [USUARIOMODI]) VALUES(" _
                   & .ParentId & ",'" _
                   & LORVAVEX.PROCNASA.Funciones.sqlEscape(.Code) & "','" _
                   & LORVAVEX.PROCNASA.Funciones.sqlEscape(.OptionName) & "','" _
                   & LORVAVEX.PROCNASA.Funciones.sqlEscape(.Description) & "'," _
                   & IIf(.IsActive, 1, 0) & "," _
                   & .SystemId & "," _
                   & .Permit & "," _
                   & IIf(.IsShortcut, 1, 0) & ",'" _
                   & LORVAVEX.PROCNASA.Funciones.sqlEscape(.ProgramCode) & "','" _
                   & LORVAVEX.PROCNASA.Funciones.sqlEscape(.UniqueName) & "',GETDATE(),'admin');"
            End With
        Else

            ' A Nothing entity is rejected before any SQL is built; Insert catches this and
            ' rethrows it with its error prefix.
            Throw New Exception("El parámetro <Menu> es nulo o vacio")

        End If

    End Function

#End Region

#Region " Insert "

    ''' <summary>
    ''' Runs the script from GetInsertScript with ExecuteScalar and converts the returned object to
    ''' Integer. The script contains no SELECT, and no identity value is requested.
    ''' </summary>
    Public Function Insert(ByVal Menu As EntityObjects.CLS_MenuInfo) As Integer

        Try

            Return _
            LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar( _
            Me.GetInsertScript(Menu), _
            _ConnectionString)

        Catch ex As Exception

            ' Errors from building or running the script land here. The text is printed to the
            ' console and wrapped in a new Exception, so callers see only the message, prefixed
            ' with 'Ha ocurrido un error: '.
            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " Update "

    Public Function Update(ByVal Menu As EntityObjects.CLS_MenuInfo) As Integer

        Try

            ' The check sits inside the Try, so the null message reaches the caller with the error
            ' prefix added.
            If Menu Is Nothing Then Throw New Exception("El parámetro <Menu> es nulo o vacio")
            With Menu

                ' Placeholders map by position: {0} is ParentId through {9} UniqueName, and {10}
                ' is Id in the WHERE clause. ACTIVO and ISBOTON receive 1 or 0 from IIf.
                Return _
                LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar( _
                    String.Format("UPDATE NIVMEN00 SET " _
                   & "[CODPADRE]  		 ='{0}'	," _
                   & "[CODIGO]   		 ='{1}'	," _
                   & "[NOMBRE]     		 ='{2}'	," _
                   & "[DESCRIPCIONNOM]  ='{3}'	," _
                   & "[ACTIVO]     		 ={4}	," _
                   & "[CODSISTEMA]      ={5}	," _
                   & "[PERMITEPOST]     ={6}	," _
                   & "[ISBOTON]      	 ={7}	," _
                   & "[CODIGOPROG]      ='{8}'	," _
                   & "[UNIQUENAME]      ='{9}'" _
                   & " WHERE [CODIGONIVMEN]={10}; SELECT @@ROWCOUNT", _
                   .ParentId, _
                   LORVAVEX.PROCNASA.Funciones.sqlEscape(.Code), _
                   LORVAVEX.PROCNASA.Funciones.sqlEscape(.OptionName), _
                   LORVAVEX.PROCNASA.Funciones.sqlEscape(.Description), _
                   IIf(.IsActive, 1, 0), _
                   .SystemId, _
                   .Permit, _
                   IIf(.IsShortcut, 1, 0), _
                   LORVAVEX.PROCNASA.Funciones.sqlEscape(.ProgramCode), _
                   LORVAVEX.PROCNASA.Funciones.sqlEscape(.UniqueName), _
                   .Id),
                   _ConnectionString)
            End With

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " Delete "

    ''' <summary>
    ''' Accepts only an entity with a positive Id and hands that Id to Delete(Integer). An Id of 0
    ''' or less gets the same null-parameter message as a Nothing entity.
    ''' </summary>
    Public Function Delete(ByVal Menu As EntityObjects.CLS_MenuInfo) As Integer

        Try

            ' AndAlso short-circuits, so Menu.Id is read only when Menu is not Nothing.
            If Menu IsNot Nothing AndAlso Menu.Id > 0 Then

                Return Me.Delete(Menu.Id)

            Else

                Throw New Exception("El parámetro <Menu> es nulo o vacio")

            End If


        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

    ''' <summary>
    ''' Removes a menu together with its whole subtree. It first reads the direct children by
    ''' CODPADRE. If there are children, each is deleted by recursing on its CODIGONIVMEN. If there
    ''' are none, the menu's ABCPUSER and SECMEN00 rows are removed. In both cases the NIVMEN00 row
    ''' itself is deleted last, after its descendants. The statements run one by one, with no
    ''' transaction around them.
    ''' </summary>
    Public Function Delete(ByVal MenuId As Integer) As Integer

        Try

            ' Only direct children are read; deeper levels are reached through the recursion
            ' below.
            Dim dt As DataTable = _
            PROCNASA.DataAccess.SqlHelper.ExecuteDatatable( _
                   String.Format("SELECT * FROM NIVMEN00 WHERE CODPADRE={0}", MenuId.ToString), _ConnectionString)


            ' If the helper returns Nothing, no statement runs at all, including the delete of the
            ' row itself.
            If dt IsNot Nothing Then

                ' The SECMEN00 and ABCPUSER cleanup runs only in the branch for menus that have no
                ' children.
                If dt.Rows.Count > 0 Then

                    For Each Row As DataRow In dt.Rows
                        ' Recursion goes depth first. For a chain 1 → 5 → 9, Delete(1) calls
                        ' Delete(5), which calls Delete(9). Menu 9 has no children, so its
                        ' security rows and its row go first, then the NIVMEN00 rows of 5 and 1,
                        ' which take the children branch.
                        Me.Delete(Row.Item("CODIGONIVMEN"))
                    Next

                Else

                    ' ABCPUSER rows are matched by comparing INITIALS+ID with INITSEC+CODNIVMENN.
                    ' They must be deleted before SECMEN00, because the subquery reads SECMEN00
                    ' rows to find them.
                    PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery( _
                           String.Format("DELETE FROM ABCPUSER WHERE INITIALS+ID in(" _
                                & "SELECT INITSEC+CODNIVMENN FROM SECMEN00" _
                                & " WHERE CODNIVMENN = {0})", MenuId.ToString), _ConnectionString)

                    ' Runs after the ABCPUSER delete, once the subquery no longer needs these
                    ' rows.
                    PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery( _
                           String.Format("DELETE FROM SECMEN00 WHERE " _
                                & "CODNIVMENN={0}", MenuId.ToString), _ConnectionString)

                End If

                ' Shared by both branches and reached only after the children or the security rows
                ' are gone.
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery( _
                       String.Format("DELETE FROM NIVMEN00 WHERE CODIGONIVMEN={0}", MenuId), _
                       _ConnectionString)

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " GetEntityObject "

    ''' <summary>
    ''' Loads one menu by CODIGONIVMEN. When no row matches, a new, unfilled CLS_MenuInfo is
    ''' returned instead of Nothing, so callers detect a missing menu by its values, not by a
    ''' Nothing test.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_MenuInfo

        Try

            Dim dt As DataTable = _
            LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable( _
            "SELECT * FROM NIVMEN00 WHERE [CODIGONIVMEN]=" & Id, _ConnectionString)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' Only the first returned row is mapped.
                Return GetEntityObject(dt.Rows(0))

            Else

                Return New EntityObjects.CLS_MenuInfo

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

    ''' <summary>
    ''' Finds the Id of a stored menu that matches the entity's NOMBRE, CODIGOPROG, ACTIVO and
    ''' CODSISTEMA. It returns the first match's CODIGONIVMEN, or 0 when nothing matches. A Nothing
    ''' table also ends in 0, the Integer default. The LEFT JOIN can repeat a menu row once per
    ''' NIVMENUOPC00 row, and only the first row is used.
    ''' </summary>
    Public Function GetEntityObject(ByVal MenuInfo As EntityObjects.CLS_MenuInfo) As Integer


        Try

            ' Text values are escaped with sqlEscape. The fixed column names are inserted through
            ' String.Format placeholders.
            Dim SqlCommand As New System.Text.StringBuilder
            SqlCommand.AppendLine(String.Format("SELECT m.* FROM NIVMEN00 m LEFT JOIN NIVMENUOPC00 mo ON m.CODIGONIVMEN=mo.CODMENU"))
            SqlCommand.AppendLine(String.Format(" WHERE [{0}]='{1}' ", "NOMBRE", LORVAVEX.PROCNASA.Funciones.sqlEscape(MenuInfo.OptionName)))
            SqlCommand.AppendLine(String.Format(" AND [{0}]='{1}' ", "CODIGOPROG", LORVAVEX.PROCNASA.Funciones.sqlEscape(MenuInfo.ProgramCode)))
            ' A Boolean formats as 'True' or 'False'. The comparison relies on the server
            ' converting that quoted text to the ACTIVO column type.
            SqlCommand.AppendLine(String.Format(" AND [{0}]='{1}' ", "ACTIVO", MenuInfo.IsActive))
            SqlCommand.AppendLine(String.Format(" AND [{0}]='{1}' ", "CODSISTEMA", MenuInfo.SystemId))

            Dim dt As DataTable = _
            LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable( _
            SqlCommand.ToString, _ConnectionString)

            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then

                    ' The row is mapped to a whole entity only to read its Id.
                    Return Me.GetEntityObject(dt.Rows(0)).Id

                Else

                    Return 0

                End If

            End If

        Catch ex As Exception

            ' Unlike most methods here, nothing is printed to the console before rethrowing.
            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Maps a NIVMEN00 row to an entity. Columns read behind an IsDBNull check keep the entity's
    ''' default when null. CODIGO, NOMBRE, DESCRIPCIONNOM and CODIGOPROG are read with ToString and
    ''' trimmed, so a null becomes an empty string. Every column named here must exist in the row's
    ''' table, otherwise Row.Item throws. GetMenuInfo is the variant that tolerates missing columns.
    ''' </summary>
    Public Function GetEntityObject(ByVal Row As DataRow) As EntityObjects.CLS_MenuInfo

        Try

            If Row IsNot Nothing Then

                Dim Menu As New EntityObjects.CLS_MenuInfo

                With Menu

                    ' The Object values are converted implicitly to each property's type on
                    ' assignment.
                    If Not IsDBNull(Row.Item("CODIGONIVMEN")) Then .Id = Row.Item("CODIGONIVMEN")
                    If Not IsDBNull(Row.Item("CODPADRE")) Then .ParentId = Row.Item("CODPADRE")
                    .Code = Row.Item("CODIGO").ToString.Trim
                    .OptionName = Row.Item("NOMBRE").ToString.Trim
                    .Description = Row.Item("DESCRIPCIONNOM").ToString.Trim
                    If Not IsDBNull(Row.Item("ACTIVO")) Then .IsActive = Row.Item("ACTIVO")
                    If Not IsDBNull(Row.Item("CODSISTEMA")) Then .SystemId = Row.Item("CODSISTEMA")
                    If Not IsDBNull(Row.Item("PERMITEPOST")) Then .Permit = Row.Item("PERMITEPOST")
                    If Not IsDBNull(Row.Item("ISBOTON")) Then .IsShortcut = Row.Item("ISBOTON")
                    .ProgramCode = Row.Item("CODIGOPROG").ToString.Trim
                    ' UNIQUENAME is assigned without trimming, unlike the other text columns.
                    If Not IsDBNull(Row.Item("UNIQUENAME")) Then .UniqueName = Row.Item("UNIQUENAME")

                End With

                Return Menu

            Else

                Throw New Exception("El parámetro <Row> es nulo o vacio")

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)

            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

    ''' <summary>
    ''' Builds a WHERE clause from each property of Menu that differs from a freshly constructed
    ''' CLS_MenuInfo, so a property left at its default is not used as a filter. Code, Description,
    ''' OptionName and UniqueName are compared trimmed and without case. Conditions are joined with
    ''' AND. Example: setting only Code '1001' and SystemId 2 gives " WHERE  ([CODIGO]='1001') AND
    ''' ([CODSISTEMA]='2')". Returns Nothing when no row matches or when Menu is Nothing.
    ''' </summary>
    Public Function FindBy(ByVal Menu As EntityObjects.CLS_MenuInfo) As List(Of EntityObjects.CLS_MenuInfo)
        Try

            If Menu IsNot Nothing Then

                ' Used only as the baseline of default values that shows which properties the
                ' caller set.
                Dim Constraint As New EntityObjects.CLS_MenuInfo
                Dim SqlCommand As New System.Text.StringBuilder
                With Menu

                    If .Code.Trim.ToUpper <> Constraint.Code.Trim.ToUpper Then
                        ' An empty builder means this is the first condition, so the AND separator
                        ' is added only from the second condition on.
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODIGO]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.Code)))
                    End If

                    If .Description.Trim.ToUpper <> Constraint.Description.Trim.ToUpper Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([DESCRIPCIONNOM]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.Description)))
                    End If

                    If .Id <> Constraint.Id Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODIGONIVMEN]={0})", _
                                                        .Id))
                    End If

                    If .ParentId <> Constraint.ParentId Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODPADRE]={0})", _
                                                        .ParentId))
                    End If

                    If .OptionName.Trim.ToUpper <> Constraint.OptionName.Trim.ToUpper Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([NOMBRE]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.OptionName)))
                    End If

                    If .Permit <> Constraint.Permit Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([PERMITEPOST]={0})", _
                                                        .Permit))
                    End If

                    ' ProgramCode is compared exactly, without the trimming and case folding used
                    ' for the other strings.
                    If .ProgramCode <> Constraint.ProgramCode Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODIGOPROG]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.ProgramCode)))
                    End If

                    If .ProgramCode <> Constraint.ProgramCode Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODIGOPROG]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.ProgramCode)))
                    End If

                    If .SystemId <> Constraint.SystemId Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([CODSISTEMA]='{0}')", _
                                                        .SystemId))
                    End If

                    If .UniqueName.Trim.ToUpper <> Constraint.UniqueName.Trim.ToUpper Then
                        If Not String.IsNullOrEmpty(SqlCommand.ToString.Trim) Then SqlCommand.Append(" AND ")
                        SqlCommand.Append(String.Format(" ([UNIQUENAME]='{0}')", _
                                                        PROCNASA.Funciones.sqlEscape(.UniqueName)))
                    End If

                End With

                ' With no condition, the query becomes a plain SELECT of the whole table, so an
                ' entity left entirely at defaults returns every menu.
                If SqlCommand.ToString.Trim <> String.Empty Then SqlCommand = New Text.StringBuilder(String.Format(" WHERE {0}", SqlCommand.ToString))

                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM NIVMEN00{0}", SqlCommand.ToString), _ConnectionString)

                If dt IsNot Nothing Then

                    ' An empty result ends the function without a list, so the caller gets Nothing
                    ' rather than an empty list.
                    If dt.Rows.Count > 0 Then

                        Dim MenuList As New List(Of EntityObjects.CLS_MenuInfo)

                        For Each Row As DataRow In dt.Rows

                            ' Each row goes through GetEntityObject(Row), which needs all NIVMEN00
                            ' columns; SELECT * provides them.
                            MenuList.Add(Me.GetEntityObject(Row))

                        Next

                        Return MenuList

                    End If

                End If

            Else

                ' Reached only when Menu is Nothing; the function then ends and returns Nothing.
                Console.WriteLine("No se encontró ningún Menu.")

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try
    End Function

#End Region

#End Region

#Region " New Menu Create "

#Region " CreateMenuItem "

    ''' <summary>
    ''' Creates a menu under MenuConfig.ParentId and returns its new CODIGONIVMEN. All steps share
    ''' one connection and transaction, in this order. It derives the next CODIGO among the parent's
    ''' children, then runs the insert plus an ABCPUSER grant and reads back the identity. Next it
    ''' adds a SECMEN00 row for each user of level User. For an active menu with OptionConfig, it
    ''' then inserts the option, NIVMENUOPC00 and FILEDATA records. A Nothing MenuConfig skips all
    ''' of this, and the Integer result is 0.
    ''' </summary>
    Public Function CreateMenuItem(ByVal MenuConfig As EntityObjects.CLS_MenuInfo, ByVal OptionConfig As EntityObjects.CLS_MenuOptionInfo) As Integer
        Try

            If MenuConfig IsNot Nothing Then

                Dim ScalarObject As Object = Nothing
                Dim CodeObject As Object
                'Generamos el Id Manual para no utilizar el de Sql
                Dim ObjectId As Object
                Dim sSQLText As System.Text.StringBuilder
                Dim oCHKConnections As Tuple(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)
                Dim sqlConn As SqlClient.SqlConnection
                Dim sqlTran As SqlClient.SqlTransaction
                Dim HasErrors As Boolean
                Dim CodeChar() As Char

                ' When SqlHelper exposes shared CHKConnections, the connection and transaction
                ' come from GetCHKConnections, and this method never commits, rolls back or closes
                ' them. Otherwise a private connection is opened with a ReadCommitted transaction,
                ' and the Finally block ends it.
                If PROCNASA.DataAccess.SqlHelper.CHKConnections IsNot Nothing Then

                    oCHKConnections = PROCNASA.DataAccess.SqlHelper.GetCHKConnections(_ConnectionString)
                    sqlConn = oCHKConnections.Item1
                    sqlTran = oCHKConnections.Item2

                Else

                    sqlConn = New SqlClient.SqlConnection(_ConnectionString)
                    sqlConn.Open()
                    sqlTran = sqlConn.BeginTransaction(IsolationLevel.ReadCommitted)

                End If

                ' The sibling lookup runs on the same connection and transaction as the inserts,
                ' so codes already written in that transaction are visible to MAX.
                Try
                    'generamos el código
                    'Ubicamos el mayor código de los menu hijos del padre 
                    'el sistema se compone de 4 menus principales 1000,2000,3000,4000
                    CodeObject = PROCNASA.DataAccess.SqlHelper.ExecuteScalar( _
                     String.Format("SELECT MAX(CODIGO) FROM  " _
                    & " NIVMEN00 " _
                    & " WHERE CODPADRE  = {0} ", _
                    MenuConfig.ParentId), _
                    sqlConn, sqlTran)

                    ' The code needs a value that is not DBNull and not empty before its last
                    ' character can be taken.
                    If CodeObject IsNot Nothing AndAlso Not IsDBNull(CodeObject) AndAlso CStr(CodeObject).Length > 0 Then
                        'asignamos el siguiente caracter según la tabla ascii

                        CodeChar = CStr(CodeObject).ToCharArray
                        ' Only the last character is raised by one character code, and earlier
                        ' characters are never carried into. Example: a MAX of '1003' becomes
                        ' '1004'.
                        CodeChar.SetValue(Chr(Asc(CStr(CodeObject).Chars(CStr(CodeObject).Length - 1)) + 1), CodeChar.Length - 1)
                        CodeObject = New String(CodeChar)

                    Else

                        ' With no sibling, a top-level menu starts at '1000'. A child starts at
                        ' the parent's CODIGO followed by '00', so the first child under parent
                        ' code '1002' gets '100200'.
                        If MenuConfig.ParentId = 0 Then

                            CodeObject = "1000"

                        Else

                            ' ParentId is compared with CODIGONIVMEN here, because the parent's
                            ' CODIGO is needed as the prefix.
                            ObjectId = PROCNASA.DataAccess.SqlHelper.ExecuteScalar( _
                             String.Format("SELECT CODIGO FROM  " _
                            & " NIVMEN00 " _
                            & " WHERE CODIGONIVMEN  = {0} ", _
                            MenuConfig.ParentId), _
                            sqlConn, sqlTran)

                            If ObjectId IsNot Nothing AndAlso Not IsDBNull(ObjectId) AndAlso CStr(ObjectId).Length > 0 Then

                                CodeObject = String.Format("{0}00", ObjectId)

                            End If

                        End If

                    End If

                    ' The derived code is written back into the caller's entity, so after the call
                    ' MenuConfig.Code holds the stored value.
                    MenuConfig.Code = CodeObject


                    'insertar nuevo menu
                    sSQLText = New Text.StringBuilder
                    ' The lines starting with -- are SQL comments, and PRINT only sends a message,
                    ' so neither changes the value the batch returns.
                    sSQLText.AppendLine(String.Format("--CREANDO VÍNCULO ASOCIADO A {0} / {1}", MenuConfig.ParentId, MenuConfig.OptionName))
                    sSQLText.AppendLine("--INSERTAR NIVEL DE MENU")
                    sSQLText.AppendLine(GetInsertScript(MenuConfig))
                    ' @@IDENTITY is read right after the INSERT to capture the new CODIGONIVMEN.
                    ' It reports the last identity created in the session, including any created
                    ' by triggers.
                    sSQLText.AppendLine("DECLARE @MENUID INT=@@IDENTITY")
                    sSQLText.AppendLine("PRINT @MENUID")
                    sSQLText.AppendLine("--INSERTAR ASOCIANDO USUARIOS DEL MENU PADRE")
                    ' Gives the new menu ABCPUSER rows with BREAK 0 for each INITSEC in SECMEN00
                    ' of one particular menu. That menu is the one whose CODIGONIVMEN matches a
                    ' NIVMEN00 row whose UNIQUENAME is a CODIGONIVMENUOPC of a TIPO 1 option of
                    ' the parent. The = comparison needs that subquery to return at most one row,
                    ' or SQL Server fails the batch.
                    sSQLText.AppendLine(String.Format("INSERT INTO ABCPUSER(INITIALS,ID,[BREAK])SELECT INITSEC,@MENUID,0" _
                                                & " FROM SECMEN00 WHERE CODNIVMENN = (SELECT CODIGONIVMEN" _
                                                & " FROM NIVMEN00" _
                                                & " WHERE UNIQUENAME IN(SELECT CODIGONIVMENUOPC" _
                                                & " FROM NIVMENUOPC00 WHERE CODMENU ={0} AND TIPO=1))", MenuConfig.ParentId, MenuConfig.OptionName))


                    ' The last SELECT makes @MENUID the scalar that ExecuteScalar returns; the
                    ' INSERT statements before it return no result set.
                    sSQLText.AppendLine("SELECT @MENUID")

                    ScalarObject = _
                    PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sSQLText.ToString, sqlConn, sqlTran)

                    'Pasamos la propiedad del menu padre 
                    'Insertamos el menu creado para los usuarios del padre
                    If ScalarObject IsNot Nothing AndAlso Not IsDBNull(ScalarObject) AndAlso IsNumeric(ScalarObject) Then

                        Dim Security As New DORVOVIK.DataLayer.CLS_User
                        Dim ListUser As List(Of CLS_UserInfo)

                        ' Each user of level User gets a SECMEN00 row for the new menu, whether or
                        ' not that user had access to the parent.
                        ListUser = Security.FindBy(New CLS_UserInfo With {.Level = CLS_UserInfo.enumLevel.User})

                        If ListUser IsNot Nothing AndAlso ListUser.Count > 0 Then

                            For Each usr As CLS_UserInfo In ListUser

                                ' A fresh builder per user, so each statement runs on its own.
                                sSQLText = New Text.StringBuilder

                                sSQLText.AppendLine(String.Format("--CREAR REGISTRO PARA EL USUARIO {0} EN SECMEN00 MENÚ {1}", _
                                                                  usr.Initials, ScalarObject.ToString))

                                ' The placeholders are swapped. {1} is the new menu Id and goes to
                                ' CODNIVMENN, and {0} is the escaped initials and goes to INITSEC.
                                sSQLText.AppendLine(String.Format("INSERT INTO SECMEN00 (CODNIVMENN, INITSEC,[BREAK]) VALUES ({1},'{0}',0)", _
                                                                  LORVAVEX.PROCNASA.Funciones.sqlEscape(usr.Initials), _
                                                                  ScalarObject.ToString))

                                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sSQLText.ToString, sqlConn, sqlTran, 0)

                            Next

                        End If

                        '------------------------------------
                        'MENU OPCION
                        '------------------------------------

                        'Crear un registro en el menú opcion
                        If MenuConfig.IsActive AndAlso OptionConfig IsNot Nothing Then

                            Dim File As New CLS_FILE01

                            'Copiar las propiedades del objeto que se va  crear
                            OptionConfig.MenuId = ScalarObject
                            ' Together with MenuId set just above, this ties the option to the new
                            ' menu. Both values stay in the caller's OptionConfig afterwards.
                            OptionConfig.Clave = MenuConfig.UniqueName

                            sSQLText = New Text.StringBuilder

                            sSQLText.AppendLine(String.Format("--CREAR VÍNCULO DE MENU A {0}", ScalarObject.ToString))
                            sSQLText.AppendLine("--INSERTAR NIVEL DE MENU")
                            sSQLText.AppendLine(File.GetInsertString(OptionConfig))
                            ' This is a separate batch, so @MENUID can be declared again. It now
                            ' holds the identity created by the CLS_FILE01 statement, which
                            ' NIVMENUOPC00 and FILEDATA use as CODFILE. That statement must
                            ' therefore be the last identity insert before this line.
                            sSQLText.AppendLine("DECLARE @MENUID INT=@@IDENTITY")
                            sSQLText.AppendLine("PRINT @MENUID")
                            sSQLText.AppendLine("--INSERTAR ASOCIANDO USUARIOS DEL MENU PADRE")
                            ' Links the new NIVMEN00 Id ({0}) to the new option as TIPO 1, taking
                            ' CODIGO from the FILE01 row whose CODFILE is @MENUID.
                            sSQLText.AppendLine(String.Format("INSERT INTO NIVMENUOPC00(CODMENU,TIPO,NIVMENUOPC00.CODIGONIVMENUOPC,[CODIGO]) VALUES ({0},1,@MENUID,(SELECT FIL.CODIGO FROM FILE01 FIL WHERE FIL.CODFILE=@MENUID))", ScalarObject.ToString))

                            ' Creates the FILEDATA row keyed by @MENUID. FILEDATAVER is fixed at
                            ' 0, the three dates are sent as 'yyyy-MM-dd HH:mm:ss' text, and
                            ' FileSize is sent bare. Icon and FileData are not put in the text.
                            ' When present, extra UPDATE statements set them from @ICON and
                            ' @FILEDATA, so each UPDATE and its parameter below are added under
                            ' the same condition.
                            sSQLText.AppendLine(String.Format("INSERT INTO FILEDATA(CODFILE,CODTIPE00,FILEDATAPAT,FILEDATADES,FILEDATALDE,FILEDATAPAR,FILEDATFREG" _
                                                               & ",FILEDATFMOD,FILEDATUCRE,FILEDATUMOD,FILEDATAVER,FILEDATFVER,FILEDATASIZE,FILEDATAURL,FILEDATPROG,FILEDATKEY)" _
                                                               & " VALUES(@MENUID,'{1}','{2}','{3}','{4}','{5}'," _
                                                               & "'{6}','{7}','{8}','{9}',0," _
                                                               & "'{10}',{11}," _
                                                               & "'{12}','{13}','{14}')" _
                                                               & If(OptionConfig.Icon IsNot Nothing, "; UPDATE FILEDATA SET ICON=@ICON WHERE CODFILE=@MENUID", String.Empty) _
                                                               & If(OptionConfig.FileData IsNot Nothing, "; UPDATE FILEDATA SET FILEDATA=@FILEDATA WHERE CODFILE=@MENUID", String.Empty) _
                                                               & ";", _
                                                               OptionConfig.MenuId, OptionConfig.ItemType, _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.FileFullPath), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.ShortDescription), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.LongDescription), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.Parameters), _
                                                               Format(OptionConfig.CreationDate, "yyyy-MM-dd HH:mm:ss"), _
                                                               Format(OptionConfig.ModificationDate, "yyyy-MM-dd HH:mm:ss"), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.CreationUser), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.ModificationUser), _
                                                               Format(OptionConfig.FileDate, "yyyy-MM-dd HH:mm:ss"), _
                                                               OptionConfig.FileSize, _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.UrlDocumentation), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.ProgramCode), _
                                                               LORVAVEX.PROCNASA.Funciones.sqlEscape(OptionConfig.Clave)))

                            ' Run with SqlCommand directly rather than through SqlHelper, so the
                            ' binary parameters can be attached; it uses the same connection and
                            ' transaction.
                            Using sqlCom As New SqlClient.SqlCommand(sSQLText.ToString, sqlConn, sqlTran)

                                With sqlCom

                                    If OptionConfig.Icon IsNot Nothing Then

                                        .Parameters.AddWithValue("@ICON", OptionConfig.Icon)

                                    End If

                                    If OptionConfig.FileData IsNot Nothing Then

                                        .Parameters.AddWithValue("@FILEDATA", OptionConfig.FileData)

                                    End If

                                    ' ExecuteScalar is used only to run the batch; its result is
                                    ' not kept.
                                    .ExecuteScalar()

                                End With

                            End Using

                        End If

                    End If

                Catch ex As Exception

                    ' A failure anywhere in the transaction is written to the event log and not
                    ' rethrown. HasErrors makes the Finally block roll back.
                    HasErrors = True

                    PROCNASA.BusinessLayer.CLS_EventLog.WriteToEventLog( _
                     ex.Message, _
                     "Creando menu. Iniciando proceso.", _
                     EventLogEntryType.Error, "29500")

                Finally

                    If PROCNASA.DataAccess.SqlHelper.CHKConnections Is Nothing Then

                        ' Commits only when a numeric, non-negative Id came back and nothing
                        ' failed. Otherwise, including when the first batch returned nothing, the
                        ' private transaction is rolled back. None of this runs when the shared
                        ' CHKConnections are in use.
                        If ScalarObject IsNot Nothing AndAlso Not IsDBNull(ScalarObject) AndAlso IsNumeric(ScalarObject) AndAlso ScalarObject >= 0 AndAlso Not HasErrors Then

                            sqlTran.Commit()

                        Else

                            sqlTran.Rollback()

                        End If

                        If sqlConn IsNot Nothing Then

                            sqlConn.Close()

                        End If

                    End If

                End Try

                ' If the first batch never returned, ScalarObject is still Nothing, which becomes
                ' 0 in the Integer result.
                Return ScalarObject

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)

            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " GetSimpleMenuTable "

    ''' <summary>
    ''' Returns the main NIVMEN00 columns for every menu, ordered by CODPADRE and then CODIGO, so
    ''' siblings come out in code order. The String.Format calls only insert fixed column and table
    ''' names.
    ''' </summary>
    Public Function GetSimpleMenuTable() As DataTable

        Try

            Dim SqlText As New Text.StringBuilder
            SqlText.Append(String.Format("SELECT {2}.{0},{2}.{1}", "CODIGONIVMEN", "CODSISTEMA", "NIVMEN00"))
            SqlText.Append(String.Format(",{0},{1},{2}", "NOMBRE", "DESCRIPCIONNOM", "ACTIVO"))
            SqlText.Append(String.Format(",{0}", "UNIQUENAME"))
            SqlText.Append(String.Format(",{0}", "CODIGOPROG"))
            SqlText.Append(",CODPADRE,CODIGO")
            SqlText.Append(String.Format(" FROM {0} ORDER BY CODPADRE,CODIGO ASC", "NIVMEN00"))

            Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlText.ToString, _ConnectionString, 99)

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " GetProgramCodes "

    Public Function GetProgramCodes(Optional ByVal ProgramCode As String = "") As DataTable

        Try

            Dim strWhere As String = String.Empty

            ' A blank, whitespace or omitted ProgramCode leaves the query unfiltered.
            If Not String.IsNullOrWhiteSpace(ProgramCode) Then
                strWhere = String.Format(" WHERE {0}='{1}'", "CODIGOPROG", PROCNASA.Funciones.sqlEscape(ProgramCode))
            End If

            Dim _SqlCommand As New Text.StringBuilder
            ' ITEM joins the program code with the fixed parts '1000' and 'SOURCE1', separated by
            ' '|'. Code 'ABC' gives 'ABC|1000|SOURCE1'. A NULL CODIGOPROG makes ITEM NULL, because
            ' concatenating with NULL yields NULL under SQL Server's default settings.
            _SqlCommand.AppendFormat("SELECT {0}+'|'+'1000'+'|'+'SOURCE1' AS ITEM,{0},NOMBRE,ACTIVO FROM NIVMEN00{1}",
                                     "CODIGOPROG", strWhere)

            Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(_SqlCommand.ToString, _ConnectionString, 99)

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)
            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

#Region " GetTreeMenuTable "

    ''' <summary>
    ''' Flattens the menu tree with a recursive CTE. The anchor takes rows with CODPADRE 0, and each
    ''' recursive step adds the children of rows already found. LABEL carries the chain of
    ''' descriptions from the root, e.g. 'A -- B -- C'. HIJO is CODIGONIVMEN+1. Rows not reachable
    ''' from a CODPADRE 0 root are left out, there is no ORDER BY, and SQL Server's default limit of
    ''' 100 recursion levels applies.
    ''' </summary>
    Public Function GetTreeMenuTable() As DataTable

        Dim SqlText As New Text.StringBuilder("DECLARE @SERIE VARCHAR(50), @SERIE1 VARCHAR(50), @SERIE2 VARCHAR(50), @SERIE3 VARCHAR(50), @NOMBRE VARCHAR(50), @DESCRIPCIONNOM VARCHAR(50), @ACTIVO VARCHAR(50), @CODSISTEMA VARCHAR(50), @CODIGONIVMENN VARCHAR(50), @PERMITEPOST VARCHAR(50), @ISBOTON VARCHAR(50), @CODIGOPROG VARCHAR(50), @UNIQUENAME VARCHAR(50)  ")
        SqlText.AppendLine()
        SqlText.AppendLine("SET @SERIE = 'L=0&A=-1&V=20&GM=090420';")
        ' Both parts cast LABEL to VARCHAR(MAX), because a recursive CTE needs matching column
        ' types in the anchor and the recursive member, and the concatenated label would otherwise
        ' differ from DESCRIPCIONNOM's type.
        SqlText.AppendLine("WITH TREEMENUX AS (SELECT NIVMEN00.CODIGONIVMEN, CAST(NIVMEN00.DESCRIPCIONNOM AS VARCHAR(MAX)) AS LABEL, NIVMEN00.CODPADRE, NIVMEN00.CODIGONIVMEN+1 AS HIJO" _
                           & ", NIVMEN00.CODIGO, NIVMEN00.NOMBRE, NIVMEN00.DESCRIPCIONNOM, NIVMEN00.ACTIVO, NIVMEN00.CODSISTEMA, NIVMEN00.PERMITEPOST, NIVMEN00.ISBOTON, NIVMEN00.CODIGOPROG, NIVMEN00.UNIQUENAME" _
                           & " FROM NIVMEN00 WHERE NIVMEN00.CODPADRE=0")
        SqlText.AppendLine(String.Format("UNION ALL " _
            & "SELECT {0}.CODIGONIVMEN, CAST(TREEMENUX.LABEL+' -- '+{0}.DESCRIPCIONNOM AS VARCHAR(MAX)), {0}.CODPADRE, {0}.CODIGONIVMEN+1" _
            & ", {0}.CODIGO, {0}.NOMBRE, {0}.DESCRIPCIONNOM, {0}.ACTIVO, {0}.CODSISTEMA, {0}.PERMITEPOST, {0}.ISBOTON, {0}.CODIGOPROG, {0}.UNIQUENAME" _
            & " FROM {0} INNER JOIN TREEMENUX ON {0}.CODPADRE = TREEMENUX.CODIGONIVMEN) " _
            & "SELECT * FROM TREEMENUX ", "NIVMEN00"))


        ' There is no Try here, so helper errors reach the caller unwrapped.
        Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlText.ToString, _ConnectionString)

    End Function

#End Region

#Region " DeleteSatelliteMenu "

    ''' <summary>
    ''' Deletes, in one batch, the NIVMENUOPC00 rows and then the NIVMEN00 rows for a CODIGOPROG.
    ''' Options go first, because their subquery finds the menu through NIVMEN00. There is no Try,
    ''' so errors propagate from ExecuteNonQuery as they are; otherwise the result is True.
    ''' </summary>
    Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Boolean

        Dim SqlText As New Text.StringBuilder

        SqlText.AppendLine(String.Format("--GET MENU CODIGONIVMEN WHERE PROGRAMCODE='{0}'", PROCNASA.Funciones.sqlEscape(ProgramCode)))
        SqlText.AppendLine(String.Format("SELECT CODIGONIVMEN FROM NIVMEN00 WHERE {0}='{1}'", "CODIGOPROG", PROCNASA.Funciones.sqlEscape(ProgramCode)))
        ' CODMENU = (subquery) requires at most one NIVMEN00 row with that program code. With
        ' more, SQL Server fails the statement.
        SqlText.AppendLine(String.Format("DELETE FROM NIVMENUOPC00 WHERE CODMENU=(SELECT CODIGONIVMEN FROM NIVMEN00 WHERE {0}='{1}')", "CODIGOPROG", PROCNASA.Funciones.sqlEscape(ProgramCode)))
        SqlText.AppendLine(String.Format("DELETE FROM NIVMEN00 WHERE {0}='{1}'", "CODIGOPROG", PROCNASA.Funciones.sqlEscape(ProgramCode)))

        PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(SqlText.ToString, _ConnectionString)

        Return True

    End Function

#End Region

#Region " GetIdNIVMEN00 "

    ''' <summary>
    ''' Reads CODIGONIVMEN from SECMEN01 for the given ACCESINIC and converts it to Integer. Without
    ''' a Try, errors reach the caller unchanged.
    ''' </summary>
    Public Function GetIdNIVMEN00(ByVal OptionTypeId As Integer) As Integer

        Return _
        PROCNASA.DataAccess.SqlHelper.ExecuteScalar( _
        String.Format("SELECT CODIGONIVMEN  FROM SECMEN01 WHERE ACCESINIC={0}", OptionTypeId),
                       _ConnectionString)

    End Function

#End Region

#Region " GetOrderMenu "

    ''' <summary>
    ''' Obtiene el siguiente Orden disponible
    ''' </summary>
    ''' <param name="ParentId">Codigo del Padre</param>
    ''' <returns>Orden Disponible</returns>
    ''' <remarks></remarks>
    Public Function GetOrderMenu(ByVal ParentId As Integer) As String

        ' Computes the next CODIGO for a new child of ParentId with the same rules as
        ' CreateMenuItem, but on its own connection and without a transaction, so the value is not
        ' held for a later insert. Examples: children '2001' and '2003' give '2004'; no children
        ' under parent code '2000' gives '200000'; no top-level menus gives '1000'.
        Try

            Dim ScalarObject As Object
            'Generamos el Id Manual para no utilizar el de Sql
            Dim ObjectId As Object
            Dim sqlComText As String
            Dim CodeChar() As Char

            Using sqlConn As New SqlClient.SqlConnection(_ConnectionString)

                With sqlConn

                    .Open()

                    'generamos el código
                    'Ubicamos el mayor código de los menu hijos del padre 
                    'Dentro del mismo programa es de 4 caracteres
                    sqlComText = String.Format("SELECT MAX(CODIGO) FROM  " _
                    & " NIVMEN00 " _
                    & " WHERE CODPADRE  = {0} ", _
                    ParentId)
                    Using sqlCom As New SqlClient.SqlCommand(sqlComText, sqlConn)
                        ScalarObject = sqlCom.ExecuteScalar
                    End Using

                    If ScalarObject IsNot Nothing AndAlso Not IsDBNull(ScalarObject) AndAlso CStr(ScalarObject).Length > 0 Then
                        'asignamos el siguiente caracter según la tabla ascii

                        CodeChar = CStr(ScalarObject).ToCharArray
                        ' Same single-character increment as in CreateMenuItem, with no carry.
                        CodeChar.SetValue(Chr(Asc(CStr(ScalarObject).Chars(CStr(ScalarObject).Length - 1)) + 1), CodeChar.Length - 1)
                        ScalarObject = New String(CodeChar)

                    Else

                        If ParentId = 0 Then

                            ScalarObject = "1000"

                        Else

                            sqlComText = String.Format("SELECT CODIGO FROM  " _
                            & " NIVMEN00 " _
                            & " WHERE CODIGONIVMEN  = {0} ", _
                            ParentId)
                            Using sqlCom As New SqlClient.SqlCommand(sqlComText, sqlConn)
                                ObjectId = sqlCom.ExecuteScalar
                            End Using

                            If ObjectId IsNot Nothing AndAlso Not IsDBNull(ObjectId) AndAlso CStr(ObjectId).Length > 0 Then

                                ScalarObject = String.Format("{0}00", ObjectId)

                            End If

                        End If

                    End If

                    ' The Using block would also close the connection; the explicit Close ends it
                    ' before the result is converted.
                    .Close()

                End With

                ' MAX over no rows yields DBNull. If the parent row is also not found,
                ' ScalarObject keeps that DBNull and CStr raises an error, which the Catch wraps.
                Return CStr(ScalarObject)

            End Using

        Catch ex As Exception

            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Function

#End Region

#Region " FindProgramCodeItem "

    Public Function FindProgramCodeItem(ItemId As Integer) As String

        Try

            ' Only positive ids are looked up.
            If ItemId > 0 Then

                ' Returns ICONLABEL of the first FILEDATA row for CODFILE; CStr turns the helper's
                ' result into text.
                Return CStr(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT TOP 1 ICONLABEL FROM FILEDATA WHERE CODFILE={0}", ItemId), ConnectionString))

            End If

            Return False

        Catch ex As Exception

            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Function

#End Region

#Region "ExistProgramCode"

    Public Function ExistProgramCode(ProgramCode As String) As Integer

        Try

            ' Queries only for a non-empty code; the CODFILE found is converted to Integer.
            If Not String.IsNullOrEmpty(ProgramCode) Then

                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT CODFILE FROM FILE01 WHERE CODIGOPROG='{0}'", PROCNASA.Funciones.sqlEscape(ProgramCode)), ConnectionString)

            End If

        Catch ex As Exception

            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Function

#End Region

#Region "RemoveMissingItem"

    ''' <summary>
    ''' Joins the ids into a comma list, so {4, 7} becomes '4,7', and deletes the TIPO 1
    ''' NIVMENUOPC00 rows whose CODIGONIVMENUOPC is in it. Only that DELETE is live SQL; the other
    ''' lines of the text are SQL comments.
    ''' </summary>
    Public Sub RemoveMissingItem(ListMenu As List(Of Integer))

        Try

            If ListMenu IsNot Nothing AndAlso ListMenu.Count > 0 Then
                Dim sListMenu As String = String.Join(",", ListMenu.ToArray)
                Dim sSQLText As String = String.Format("--Delete Menu ({0})
                                                        DELETE FROM NIVMENUOPC00 WHERE CODIGONIVMENUOPC in({0}) AND TIPO=1
                                                        --DELETE FROM NIVMEN00 WHERE CODIGONIVMEN in({0})
                                                        ", sListMenu)


                ' The script is written out through WriteTextFile before it executes, so the text
                ' is recorded even if the DELETE then fails.
                PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile("sql", sSQLText)

                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sSQLText, ConnectionString)

            End If

        Catch ex As Exception

            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Sub

    ''' <summary>
    ''' Moves the listed menus under Parent by setting FILE01.PERFIL and NIVMEN00.CODPADRE to the
    ''' escaped Parent text for each CODIGONIVMEN in the list. It runs two separate statements with
    ''' no transaction around them.
    ''' </summary>
    Public Sub RemoveMissingItem(Parent As String, ListMenu As List(Of Integer))

        Try

            If ListMenu IsNot Nothing AndAlso ListMenu.Count > 0 Then
                ' The list holds Integers, so it is placed in the IN clause without quoting or
                ' escaping.
                Dim sListMenu As String = String.Join(",", ListMenu.ToArray)
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("UPDATE FILE01 SET PERFIL='{0}' WHERE CODIGONIVMEN in({1})", PROCNASA.Funciones.sqlEscape(Parent), sListMenu), ConnectionString)
                PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("UPDATE NIVMEN00 SET CODPADRE='{0}' WHERE CODIGONIVMEN in({1})", PROCNASA.Funciones.sqlEscape(Parent), sListMenu), ConnectionString)

            End If

        Catch ex As Exception

            Throw New Exception(String.Format("Ha ocurrido un error: {0}", ex.Message))

        End Try

    End Sub

#End Region

#End Region

#Region " GetMenuInfo "

    ''' <summary>
    ''' Tolerant variant of GetEntityObject(Row): each property is set only when its column exists
    ''' in the row's table. This lets it map partial result sets, such as those of
    ''' GetSimpleMenuTable or GetProgramCodes, and absent properties keep the entity's defaults.
    ''' Null handling per column matches GetEntityObject(Row).
    ''' </summary>
    Public Function GetMenuInfo(ByVal Row As DataRow) As EntityObjects.CLS_MenuInfo

        Try

            If Row IsNot Nothing Then

                Dim Menu As New EntityObjects.CLS_MenuInfo

                With Menu

                    If Row.Table.Columns.Contains("CODIGONIVMEN") AndAlso Not IsDBNull(Row.Item("CODIGONIVMEN")) Then .Id = Row.Item("CODIGONIVMEN")
                    If Row.Table.Columns.Contains("CODPADRE") AndAlso Not IsDBNull(Row.Item("CODPADRE")) Then .ParentId = Row.Item("CODPADRE")
                    ' The column check comes first, so Row.Item is read only for columns that
                    ' exist.
                    If Row.Table.Columns.Contains("CODIGO") Then .Code = Row.Item("CODIGO").ToString.Trim
                    If Row.Table.Columns.Contains("NOMBRE") Then .OptionName = Row.Item("NOMBRE").ToString.Trim
                    If Row.Table.Columns.Contains("DESCRIPCIONNOM") Then .Description = Row.Item("DESCRIPCIONNOM").ToString.Trim
                    If Row.Table.Columns.Contains("ACTIVO") AndAlso Not IsDBNull(Row.Item("ACTIVO")) Then .IsActive = Row.Item("ACTIVO")
                    If Row.Table.Columns.Contains("CODSISTEMA") AndAlso Not IsDBNull(Row.Item("CODSISTEMA")) Then .SystemId = Row.Item("CODSISTEMA")
                    If Row.Table.Columns.Contains("PERMITEPOST") AndAlso Not IsDBNull(Row.Item("PERMITEPOST")) Then .Permit = Row.Item("PERMITEPOST")
                    If Row.Table.Columns.Contains("ISBOTON") AndAlso Not IsDBNull(Row.Item("ISBOTON")) Then .IsShortcut = Row.Item("ISBOTON")
                    If Row.Table.Columns.Contains("CODIGOPROG") Then .ProgramCode = Row.Item("CODIGOPROG").ToString.Trim
                    If Row.Table.Columns.Contains("UNIQUENAME") AndAlso Not IsDBNull(Row.Item("UNIQUENAME")) Then .UniqueName = Row.Item("UNIQUENAME")

                End With

                Return Menu

            Else

                Throw New Exception("El parámetro <Row> es nulo o vacio")

            End If

        Catch ex As Exception

            Dim sMsgx As String = String.Format("Ha ocurrido un error: {0}", ex.Message)

            Console.WriteLine(sMsgx)

            Throw New Exception(sMsgx)

        End Try

    End Function

#End Region

End Class
End Namespace
