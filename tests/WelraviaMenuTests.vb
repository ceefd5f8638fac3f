''' <summary>The Welravia menu: its tree, items, listings, satellite menus and permissions.</summary>
<Collection("server")>
Public Class WelraviaMenuTests
    ''' <summary>
    ''' Connection string of the Welravia database; every raw SQL setup and check in this class runs
    ''' on it, so the rows read back are the same ones the menu and permission classes write.
    ''' </summary>
    Private ReadOnly Wel As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.WelraviaConnectionString

    ''' <summary>
    ''' xUnit passes in the shared collection fixture here; the body keeps nothing, so the parameter
    ''' only ties this class to that fixture being set up before any test runs.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' Inserts a menu whose code comes from GetOrderMenu for the parent, with the other fields
    ''' built from Name ("Sales" gives "Sales's menu", "PSales", "USales"). It then reloads the menu
    ''' by option name, so the result carries the Id the database assigned. Single() throws if two
    ''' menus share the name, so callers use distinct names on a cleared NIVMEN00.
    ''' </summary>
    Private Function NewMenu(Menus As CLS_NIVMEN00, ParentId As Integer, Name As String) As CLS_MenuInfo
        Menus.Insert(New CLS_MenuInfo With {.ParentId = ParentId, .Code = Menus.GetOrderMenu(ParentId), .OptionName = Name, .Description = Name & "'s menu", .IsActive = True,
                     .SystemId = 3, .ProgramCode = "P" & Name, .UniqueName = "U" & Name})
        Return Menus.FindBy(New CLS_MenuInfo With {.OptionName = Name}).Single()
    End Function

    <Fact>
    Public Sub MenuTreeNodes()
        ' Menus, their security rows and users are cleared first, because leftover rows would
        ' shift the generated codes and the counts asserted below.
        SqlHelper.ExecuteNonQuery("DELETE FROM NIVMEN00; DELETE FROM SECMEN00; DELETE FROM ABCPUSER", Wel)
        Dim Menus As New CLS_NIVMEN00()
        ' GetInsertScript only returns SQL text naming the table; nothing is written here.
        Assert.Contains("NIVMEN00", Menus.GetInsertScript(New CLS_MenuInfo With {.OptionName = "x"}))
        Dim Root = NewMenu(Menus, 0, "Sales")
        ' On an empty table GetOrderMenu(0) gives the first root the code "1000".
        Assert.Equal({"1000", "Sales's menu", "PSales", "USales"}, {Root.Code, Root.Description, Root.ProgramCode, Root.UniqueName})
        Dim Child = NewMenu(Menus, Root.Id, "Invoices")
        ' A child's code is its parent's code plus two digits: the first child of "1000" is
        ' "100000". After one child exists, the next call for the same parent returns "100001".
        Assert.Equal("100000", Child.Code)
        Assert.Equal("100001", Menus.GetOrderMenu(Root.Id))
        Child.Description = "Bills"
        Menus.Update(Child)
        Assert.Equal("Bills", Menus.GetEntityObject(Child.Id).Description)
        Assert.Equal(Child.Id, Menus.FindBy(New CLS_MenuInfo With {.Description = "Bills"}).Single().Id)
        ' This overload of GetEntityObject matches on several fields of the example object and
        ' returns the Id, not an object.
        Assert.Equal(Child.Id, Menus.GetEntityObject(New CLS_MenuInfo With {.OptionName = "Invoices", .ProgramCode = "PInvoices", .IsActive = True, .SystemId = 3}))
        ' The check relies on the simple table listing the child second, after the root.
        Assert.Equal("Bills", Menus.GetMenuInfo(Menus.GetSimpleMenuTable().Rows(1)).Description)
        ' Adds a security row and a user row that point at the child's Id, so the delete below can
        ' be seen reaching rows in other tables.
        SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO SECMEN00 (CODNIVMENN, INITSEC) VALUES ({0}, 'AR'); INSERT INTO ABCPUSER (INITIALS, ID) VALUES ('AR', '{0}')", Child.Id), Wel)
        ' Deleting the root also removes its child. FindBy then returns Nothing rather than an
        ' empty list, and the ABCPUSER row tied to the child is gone too.
        Menus.Delete(Root)
        Assert.Null(Menus.FindBy(New CLS_MenuInfo With {.SystemId = 3}))
        Assert.Equal(CObj(0), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM ABCPUSER", Wel))
        ' A menu with no Id set makes Delete throw.
        Assert.Throws(Of Exception)(Function() Menus.Delete(New CLS_MenuInfo))
    End Sub

    <Fact>
    Public Sub MenuItemIsCreatedWithItsSecurityAndFileRows()
        SqlHelper.ExecuteNonQuery("DELETE FROM NIVMEN00; DELETE FROM SECMEN00; DELETE FROM NIVMENUOPC00; DELETE FROM FILEDATA; DELETE FROM T_FILE01", Wel)
        ' A user with initials AR must exist first, because CreateMenuItem writes a SECMEN00 row
        ' that the check below expects to carry those initials.
        Call New CLS_User().Insert(New CLS_UserInfo With {.Login = "ar", .Initials = "AR", .Level = CLS_UserInfo.enumLevel.User})
        Dim Menus As New CLS_NIVMEN00()
        Dim Root = NewMenu(Menus, 0, "Sales")
        ' No Code is given; CreateMenuItem picks the next code under the parent and returns the
        ' new menu Id.
        Dim Id = Menus.CreateMenuItem(New CLS_MenuInfo With {.ParentId = Root.Id, .OptionName = "Orders", .IsActive = True, .UniqueName = "UOrders"},
                                      New CLS_MenuOptionInfo With {.FileFullPath = "o.exe", .CreationDate = Today, .ModificationDate = Today, .FileDate = Today, .Icon = {1}})
        Assert.Equal("100000", Menus.GetEntityObject(Id).Code)
        ' One call fills five tables: the menu, its security row, the option file keyed by
        ' UniqueName, the icon bytes, and an NIVMENUOPC00 row of type 1.
        Assert.Equal(CObj(1), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM NIVMEN00 WHERE NOMBRE = 'Orders'", Wel))
        Assert.Equal(CObj("AR"), SqlHelper.ExecuteScalar("SELECT INITSEC FROM SECMEN00 WHERE CODNIVMENN = " & Id, Wel))
        Assert.Equal(CObj("UOrders"), SqlHelper.ExecuteScalar("SELECT Clave FROM T_FILE01 WHERE MenuId = " & Id, Wel))
        Assert.Equal(New Byte() {1}, CType(SqlHelper.ExecuteScalar("SELECT ICON FROM FILEDATA", Wel), Byte()))
        Assert.Equal(CObj(Id), SqlHelper.ExecuteScalar("SELECT CODMENU FROM NIVMENUOPC00 WHERE TIPO = 1", Wel))
    End Sub

    <Fact>
    Public Sub MenuListingsTreeAndProgramCodes()
        SqlHelper.ExecuteNonQuery("DELETE FROM NIVMEN00; DELETE FROM SECMEN01; DELETE FROM FILEDATA; DELETE FROM FILE01", Wel)
        Dim Menus As New CLS_NIVMEN00()
        Dim Root = NewMenu(Menus, 0, "Sales")
        Dim Child = NewMenu(Menus, Root.Id, "Invoices")
        Dim Tree = Menus.GetTreeMenuTable()
        ' A tree label joins the ancestors' descriptions with " -- ", root first.
        Assert.Equal(CObj("Sales's menu -- Invoices's menu"), Tree.Rows.Cast(Of DataRow).Single(Function(r) CInt(r("CODIGONIVMEN")) = Child.Id)("LABEL"))
        ' An item joins the program code, the parent's menu code ("1000") and a third field with
        ' pipes.
        Assert.Equal(CObj("PInvoices|1000|SOURCE1"), Menus.GetProgramCodes("PInvoices").Rows(0)("ITEM"))
        ' With no filter, one row comes back per menu, two here.
        Assert.Equal(2, Menus.GetProgramCodes().Rows.Count)
        SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO SECMEN01 (CODIGONIVMEN, ACCESINIC) VALUES ({0}, 7); INSERT INTO FILEDATA (CODFILE, ICONLABEL) VALUES (5, 'P10'); INSERT INTO FILE01 (CODFILE, CODIGOPROG) VALUES (6, 'P10')", Child.Id), Wel)
        ' GetIdNIVMEN00 maps ACCESINIC 7 from SECMEN01 back to the menu it points at.
        Assert.Equal(Child.Id, Menus.GetIdNIVMEN00(7))
        Assert.Equal("P10", Menus.FindProgramCodeItem(5))
        ' ExistProgramCode returns the CODFILE of the FILE01 row with that program code, or 0 when
        ' no row matches.
        Assert.Equal(6, Menus.ExistProgramCode("P10"))
        Assert.Equal(0, Menus.ExistProgramCode("P99"))
    End Sub

    <Fact>
    Public Sub SatelliteMenuMaintenance()
        SqlHelper.ExecuteNonQuery("DELETE FROM NIVMEN00; DELETE FROM NIVMENUOPC00; DELETE FROM FILE01", Wel)
        Dim Menus As New CLS_NIVMEN00()
        Dim Root = NewMenu(Menus, 0, "Sales")
        Dim Child = NewMenu(Menus, Root.Id, "Invoices")
        ' Two option rows for the child with codes '41' and '42' stored as text, plus one FILE01
        ' row linked to the child.
        SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO NIVMENUOPC00 (CODMENU, TIPO, CODIGONIVMENUOPC) VALUES ({0}, 1, '41'), ({0}, 1, '42'); INSERT INTO FILE01 (CODFILE, CODIGONIVMEN) VALUES (1, {0})", Child.Id), Wel)
        ' The option whose code is in the list (41) is deleted, and the other one remains.
        Menus.RemoveMissingItem(New List(Of Integer) From {41})
        Assert.Equal(CObj("42"), SqlHelper.ExecuteScalar("SELECT CODIGONIVMENUOPC FROM NIVMENUOPC00", Wel))
        ' This overload moves each listed menu under parent 7 and also sets PERFIL of the linked
        ' FILE01 row to 7.
        Menus.RemoveMissingItem("7", New List(Of Integer) From {Child.Id})
        Assert.Equal({7, 7}, {Menus.GetEntityObject(Child.Id).ParentId, CInt(SqlHelper.ExecuteScalar("SELECT PERFIL FROM FILE01", Wel))})
        ' Deleting by program code clears the option rows and removes that menu, leaving only the
        ' root with system 3.
        Assert.True(Menus.DeleteSatelliteMenu("PInvoices"))
        Assert.Equal(CObj(0), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM NIVMENUOPC00", Wel))
        Assert.Equal(Root.Id, Menus.FindBy(New CLS_MenuInfo With {.SystemId = 3}).Single().Id)
    End Sub

    <Fact>
    Public Sub MenuPermissionsAreSavedPerUserPositionAndGroup()
        SqlHelper.ExecuteNonQuery("DELETE FROM XIClientMenuPermissions; DELETE FROM NIVMEN00", Wel)
        Dim Permissions As New CLS_MenuPermitions()
        Assert.True(Permissions.SaveMenuPermition("AR", 5, True))
        ' Saving again for the same user and menu changes the existing row instead of adding one.
        ' The total below stays 3, and AR's row ends with XPermitted 0.
        Assert.True(Permissions.SaveMenuPermition("AR", 5, False))
        Assert.True(Permissions.SavePositionMenuPermition(" P1 ", 6, True))
        Assert.True(Permissions.SaveGroupMenuPermition("G1", 7, True))
        Assert.Equal(CObj(0), SqlHelper.ExecuteScalar("SELECT XPermitted FROM XIClientMenuPermissions WHERE XIInitials = 'AR' AND NOMCodigo = 5", Wel))
        Assert.Equal(CObj(3), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM XIClientMenuPermissions", Wel))
        Dim Menus As New CLS_NIVMEN00()
        Menus.Insert(New CLS_MenuInfo With {.OptionName = "Sales"})
        Menus.Insert(New CLS_MenuInfo With {.OptionName = "Stock"})
        ' ActivateMenuForUser gives BC one permitted row per menu in NIVMEN00, so the sum is 2.
        Assert.True(Permissions.ActivateMenuForUser("BC"))
        Assert.Equal(CObj(2), SqlHelper.ExecuteScalar("SELECT SUM(XPermitted) FROM XIClientMenuPermissions WHERE XIInitials = 'BC'", Wel))
    End Sub

    <Fact>
    Public Sub EffectiveMenuPermissions()
        SqlHelper.ExecuteNonQuery("DELETE FROM XIClientMenuPermissions; DELETE FROM NIVMEN00", Wel)
        ' Group membership lives in the Pass database: AR belongs to G1.
        SqlHelper.ExecuteNonQuery("DELETE FROM t_permiso07; INSERT INTO t_permiso07 (INICPW, group6) VALUES ('AR', 'G1')", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString)
        Dim Menus As New CLS_NIVMEN00()
        For Each Name In {"A", "B", "C", "D"}
            Menus.Insert(New CLS_MenuInfo With {.OptionName = Name})
        Next
        ' The Ids are sorted so that Ids(0) to Ids(3) follow insertion order A to D.
        Dim Ids = Menus.GetSimpleMenuTable().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("CODIGONIVMEN"))).OrderBy(Function(i) i).ToArray()
        Dim Permissions As New CLS_MenuPermitions()
        Permissions.SaveMenuPermition("AR", Ids(0), True)
        Permissions.SavePositionMenuPermition("P1", Ids(1), True)
        Permissions.SaveGroupMenuPermition("G1", Ids(2), True)
        Permissions.SaveGroupMenuPermition("G2", Ids(3), True)
        ' Initials with a trailing space still match AR's single row.
        Assert.Equal(1, Permissions.GetMenuPermitionsByUser("AR ").Rows.Count)
        Assert.Equal(CObj(Ids(1)), Permissions.GetMenuPermitionByPositionCode("P1").Rows(0)("NOMCodigo"))
        Assert.Equal(CObj(Ids(2)), Permissions.GetMenuPermitionByGroupCode("G1").Rows(0)("NOMCodigo"))
        Assert.Equal(CObj("G1"), Permissions.GetGroupUser("AR").Rows(0)("group6"))
        ' With an empty user, the result combines the position rows and the group rows: one each.
        Assert.Equal(2, Permissions.GetAllUserPermitions("", "P1", "G1").Rows.Count)
        ' A Minetra user record gives AR the group G1. It is removed right after the call, so
        ' other tests never see it.
        SqlHelper.ExecuteNonQuery("INSERT INTO ADM_USUARIOS (CLOGIN, CINICIALES, CGRUPO) VALUES ('ar', 'AR', 'G1')", [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
        ' With the group passed as Nothing, the G1 permission is still returned, so the group is
        ' found from the user's own record.
        Dim All = Permissions.GetAllUserPermitions("AR", "P1", Nothing)
        SqlHelper.ExecuteNonQuery("DELETE FROM ADM_USUARIOS WHERE CINICIALES = 'AR'", [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
        ' Rows come back in the order user, position, group.
        Assert.Equal({Ids(0) & "AR", Ids(1) & "P1", Ids(2) & "G1"}, All.Rows.Cast(Of DataRow).Select(Function(r) r("NOMCodigo") & r("XIInitials")))
        ' The v2 variant runs after the Minetra row is gone and still returns all three menus; the
        ' check sorts them first, so order is not tested.
        Assert.Equal(Ids.Take(3), Permissions.GetAllUserPermitionsv2("AR", "P1", Nothing).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("NOMCodigo"))).OrderBy(Function(i) i))
        ' This variant returns menu names: B through the position and D through the group G2.
        Assert.Equal({"B", "D"}, Permissions.GetAllUserPermitionsMenu("", "P1", "G2").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NOMBRE"))).OrderBy(Function(n) n))
        ' GetMenuAll reads NIVMEN00 from the System database, so a row inserted only there shows
        ' up.
        SqlHelper.ExecuteNonQuery("INSERT INTO NIVMEN00 (NOMBRE) VALUES ('System')", [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Contains("System", Permissions.GetMenuAll().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NOMBRE"))))
    End Sub
End Class
