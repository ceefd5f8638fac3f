''' <summary>The Welravia data layer (configuration, audit log, option types and files, ribbon, session variables, task list) against the SQL Server stand-in, on the Welravia, Pass and Minetra databases of the fixture.</summary>
<Collection("server")>
Public Class WelraviaTests
    ''' <summary>
    ''' Connection string of the Welravia database, shared by the data classes tested here and by
    ''' the raw SQL checks.
    ''' </summary>
    Private ReadOnly Wel As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.WelraviaConnectionString

    ''' <summary>
    ''' xUnit passes in the shared collection fixture; the body keeps nothing, so the parameter only
    ''' makes the tests wait for that fixture.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' Runs a one-value query on the Welravia database. It returns Object, which is why the checks
    ''' compare against CObj values.
    ''' </summary>
    Private Function Scalar(Sql As String) As Object
        Return SqlHelper.ExecuteScalar(Sql, Wel)
    End Function

    <Fact>
    Public Sub ConfigurationRecordKeepsItsDataAndImages()
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99", Wel)
        Dim Config As New CLS_CONFIG99()
        ' On an empty CONFIG99, GetConfig returns Nothing rather than an empty object.
        Assert.Null(Config.GetConfig())
        Config.Insert(New CLS_WelraviaConfigurationInfo With {.ClientName = "Acme", .SmtpServer = "smtp.local", .SmtpPort = 25, .SmtpSSL = True, .OptionTypeId = 1,
                      .BackupFrecuency = 7, .UserName = "ana", .ApiKey = "k-123", .Image = {1, 2, 3}, .LogoFileData = {9, 8}})
        ' The user name passed in does not need to match: "nobody" still gets the stored row.
        ' Theme comes back "default" although it was never set.
        Dim Info = Config.GetConfig("nobody")
        Assert.Equal({"Acme", "smtp.local", "default", "k-123"}, {Info.ClientName, Info.SmtpServer, Info.Theme, Info.ApiKey})
        Assert.True(Info.SmtpSSL)
        ' Image and logo bytes are read through their own getters, not through GetConfig.
        Assert.Equal(New Byte() {1, 2, 3}, Config.GetImageData())
        Assert.Equal(New Byte() {9, 8}, Config.GetLogoFileData())
        Info.ClientName = "Acme Ltd"
        Info.SmtpSSL = False
        ' Update returns the number of rows changed.
        Assert.Equal(1, Config.Update(Info))
        Info = Config.GetConfig("ana")
        Assert.Equal("Acme Ltd", Info.ClientName)
        Assert.False(Info.SmtpSSL)
        ' The logo bytes survive an update that only changed other fields.
        Assert.Equal(New Byte() {9, 8}, Config.GetLogoFileData())

        Dim Minetra = LORVAVEX.PROCNASA.[GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        ' In the Minetra copy of CONFIG99 the SMTP password is stored AES256-encrypted, and
        ' GetConfigDbMinetra hands it back decrypted as "pw".
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99; INSERT INTO CONFIG99 (SmtpServer, SmtpPort, SmtpPass) VALUES ('mail.corp', 587, '" & LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Encrypt("pw") & "')", Minetra)
        Dim Corp = Config.GetConfigDbMinetra()
        Assert.Equal({"mail.corp", "pw"}, {Corp.SmtpServer, Corp.SmtpPass})
        Assert.Equal(587, Corp.SmtpPort)
    End Sub

    <Fact>
    Public Sub TrainingModeAndOptionTypeSwitch()
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99; INSERT INTO CONFIG99 (OptionTypeId, IsTraining) VALUES (1, 0)", Wel)
        Dim Config As New CLS_CONFIG99()
        Assert.Equal(1, Config.GetOptionType())
        ' Switches the stored option type from 1 to 2.
        Config.UpdateOptionTypeId()
        Assert.Equal(2, Config.GetOptionType())
        ' The check filters on IsTraining = 1, so this call must both set training on and save 42
        ' as the last production project.
        Assert.True(Config.UpdateTrainingProject(42))
        Assert.Equal(CObj(42), Scalar("SELECT LastProductionProjectId FROM CONFIG99 WHERE IsTraining = 1"))
    End Sub

    <Fact>
    Public Sub ProductVersionRowIsReadAndUpdated()
        SqlHelper.ExecuteNonQuery("DELETE FROM PRODUCTINFO", Wel)
        Dim Product As New Welravia.DataLayer.CLS_ProductInfo()
        ' With no row, GetEntityObject returns an empty object whose version is "", not Nothing.
        Assert.Equal("", Product.GetEntityObject().WelraviaVersion)
        Product.Insert(New Welravia.EntityObjects.CLS_ProductInfo With {.WelraviaVersion = "1.0"})
        Dim Info = Product.GetEntityObject()
        Assert.Equal("1.0", Info.WelraviaVersion)
        Info.WelraviaVersion = "2.0"
        Assert.Equal(1, Product.Update(Info))
        Assert.Equal("2.0", Product.GetEntityObject().WelraviaVersion)
    End Sub

    <Fact>
    Public Sub OptionTypesThroughTheirProcedure()
        ' The table is not cleared here, so every check works from the Id that Insert returns.
        Dim Types As New CLS_EXEC02()
        ' The apostrophe in the name checks that values reach the stored procedure without
        ' breaking its quoting.
        Dim Id = Types.Insert(New CLS_OptionTypeInfo With {.OptionType = "Report's", .Path = "c:\r.exe", .Icon = "r.ico"})
        Assert.Equal(Id, Types.GetId("Report's"))
        Assert.Equal("c:\r.exe", Types.GetEntityObject(Id).Path)
        Types.Update(New CLS_OptionTypeInfo With {.Id = Id, .OptionType = "Report's", .Path = "d:\r.exe", .Icon = "r.ico"})
        ' GetEntityObject also has an overload that looks a type up by its name.
        Assert.Equal("d:\r.exe", Types.GetEntityObject("Report's").Path)
        Assert.Equal(Id, Types.FindBy(New CLS_OptionTypeInfo With {.Path = "d:\r.exe"}).Single().Id)
        Assert.Contains(Types.GetOptionTypeTable().Rows.Cast(Of DataRow), Function(r) CInt(r("ID")) = Id)
        Types.Delete(New CLS_OptionTypeInfo With {.Id = Id})
        ' After the delete, lookup by Id yields an empty object with OptionType "", while FindBy
        ' yields Nothing.
        Assert.Equal("", Types.GetEntityObject(Id).OptionType)
        Assert.Null(Types.FindBy(New CLS_OptionTypeInfo With {.Path = "d:\r.exe"}))
    End Sub

    <Fact>
    Public Sub AuditEntriesAreWrittenAndReported()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora", Wel)
        Dim UserId = 4107
        ' A user row in the Pass database supplies the name that the report joins in for UserId.
        SqlHelper.ExecuteNonQuery("INSERT INTO usuarios (ID, Nombre, Puesto, UserName) VALUES (4107, 'Ana Ruiz', 'Clerk', 'ana')", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString)
        Dim Log As New Welravia.DataLayer.CLS_Bitacora()
        ' PushBitacora returns the new entry's Id; the apostrophe in the message checks quoting.
        Dim First = Log.PushBitacora(UserId, CType(3, CLS_BitacoraInfo.eType), "O'Neil logged in", "PC-1")
        ' This overload takes the user object and also records module, form, element type and
        ' version.
        Dim Second = Log.PushBitacora(New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.ID = UserId, .Iniciales = "AR", .Nombre = "Ana"}, CType(4, CLS_BitacoraInfo.eType),
                                      "saved", "PC-1", "Sales", "Invoices", CType(2, CLS_OptionTypeInfo.eMinetraElement), "1.0")
        ' Entry Ids grow with each insert.
        Assert.True(First > 0 AndAlso Second > First)

        Dim Report = Log.GetSimpleReport(Today, Today)
        Assert.Equal(2, Report.Rows.Count)
        Assert.Equal(CObj("Ana Ruiz"), Report.Rows(0)("Nombre"))
        ' A user filter of "0" matches nothing, while the real Id as text over a range starting
        ' yesterday matches both entries.
        Assert.Equal(0, Log.GetSimpleReport(Today, Today, "0").Rows.Count)
        Assert.Equal(2, Log.GetSimpleReport(Today.AddDays(-1), Today, UserId.ToString()).Rows.Count)
        ' A range wholly in the future returns an empty table rather than Nothing.
        Assert.Equal(0, Log.GetSimpleReport(Today.AddDays(1), Today.AddDays(2)).Rows.Count)
        Assert.True(Log.ExisteEnBitacora(Today, Today, CType(3, CLS_BitacoraInfo.eType)))
        Assert.False(Log.ExisteEnBitacora(Today, Today, CType(5, CLS_BitacoraInfo.eType)))
        ' The text filter "sav" matches part of the message "saved"; only the type-4 entry
        ' qualifies.
        Dim Entry = Log.GetBitacora(Today, Today, CType(4, CLS_BitacoraInfo.eType), "sav").Single()
        ' Initials and name come from the user object, not from the Pass database.
        Assert.Equal({"Sales", "Invoices", "AR", "Ana", "1.0"}, {Entry.ModuBita, Entry.FormBita, Entry.UsriniBita, Entry.UsrNameBita, Entry.Version})
        Assert.Equal(Today, Entry.CreationDate.Date)
        ' When nothing matches, GetBitacora returns Nothing rather than an empty list.
        Assert.Null(Log.GetBitacora(Today, Today, CType(3, CLS_BitacoraInfo.eType), "nothing like it"))
    End Sub

    <Fact>
    Public Sub AuditLogSpaceAndPurge()
        ' CatBita lists LogType 9, which the purge below leaves in place.
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora; DELETE FROM CatBita; INSERT INTO CatBita (LogType) VALUES (9)", Wel)
        ' Five rows: three sent 40-day-old rows of types 1, 2 and 9, one unsent old row, and one
        ' new row.
        SqlHelper.ExecuteNonQuery("INSERT INTO bitacora (CreationDate, LogType, LogMessage, Enviado) VALUES (GETDATE() - 40, 1, 'old sent', 1), (GETDATE() - 40, 2, 'old sent too', 1), (GETDATE() - 40, 1, 'old unsent', 0), (GETDATE() - 40, 9, 'kept type', 1), (GETDATE(), 1, 'new', 1)", Wel)
        Dim Log As New Welravia.DataLayer.CLS_Bitacora()
        Assert.True(Log.SpaceUsed(30) >= 0)
        ' The purge deletes sent rows older than 30 days unless their type is in CatBita. That
        ' removes 2 of the 5 rows and leaves the unsent, type-9 and new ones.
        Assert.True(Log.CleanBitacora(30))
        Assert.Equal(CObj(3), Scalar("SELECT COUNT(*) FROM bitacora"))
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM bitacora WHERE LogMessage LIKE 'old sent%'"))
        ' A second purge finds nothing to delete and returns False.
        Assert.False(Log.CleanBitacora(30))
    End Sub

    <Fact>
    Public Sub StatisticsSendingCycle()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora", Wel)
        ' Row 'a' is unsent with 0 attempts, 'b' is unsent with 6 attempts, and 'c' is already
        ' sent.
        SqlHelper.ExecuteNonQuery("INSERT INTO bitacora (CreationDate, LogType, LogMessage, Enviado, SendAttempts) VALUES (GETDATE() - 1, 1, 'a', 0, 0), (GETDATE() - 1, 7, 'b', 0, 6), (GETDATE() - 1, 2, 'c', 1, 0)", Wel)
        Dim Log As New Welravia.DataLayer.CLS_Bitacora()
        ' All three rows come back here, sent and unsent alike.
        Dim Top = Log.GetTopBitacora()
        Assert.Equal(3, Top.Rows.Count)
        Dim Sent = SqlHelper.ExecuteDatatable("SELECT Id, Enviado FROM bitacora WHERE LogMessage = 'a'", Wel)
        Sent.Rows(0)("Enviado") = True
        ' The table needs the Id and Enviado columns. Marking 'a' as sent stores Enviado and
        ' raises its attempt count from 0 to 1.
        Log.UpdateSentAttempt(Sent)
        Assert.Equal(CObj(1), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'a' AND Enviado = 1"))
        ' VerifySendingStatistics returns False here and resets the 6 attempts of 'b' to 0.
        Assert.False(Log.VerifySendingStatistics())
        Assert.Equal(CObj(0), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'b'"))
        SqlHelper.ExecuteNonQuery("UPDATE bitacora SET SendAttempts = 5 WHERE LogMessage = 'b'", Wel)
        ' ResetSendingStatistics also brings a count of 5 back to 0.
        Log.ResetSendingStatistics()
        Assert.Equal(CObj(0), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'b'"))
        Log.CleanSent()
        ' After CleanSent, the one unsent row ('b') is still there.
        Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM bitacora WHERE Enviado = 0"))
    End Sub

    <Fact>
    Public Sub SyncWithTheCentralStore()
        ' Two fresh entries are inserted with no sync flag set.
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora; INSERT INTO bitacora (CreationDate, LogType, LogMessage) VALUES (GETDATE(), 1, 'x'), (GETDATE(), 1, 'y')", Wel)
        Dim Log As New Welravia.DataLayer.CLS_Bitacora()
        Dim Pending = Log.GetSCCBitacora(Wel)
        Assert.Equal(2, Pending.Rows.Count)
        ' Marking a real Id returns True; Id -1 matches no row and returns False.
        Assert.True(Log.UpdateSCCBitacora(CInt(Pending.Rows(0)("Id")), Wel))
        Assert.False(Log.UpdateSCCBitacora(-1, Wel))
        Assert.Equal(1, Log.GetSCCBitacora(Wel).Rows.Count)
    End Sub

    <Fact>
    Public Sub MenuOptionFilesKeepTheirIconAndData()
        SqlHelper.ExecuteNonQuery("DELETE FROM T_FILE01", Wel)
        Dim Files As New CLS_FILE01()
        ' Insert returns the new Id; the apostrophe in the description checks quoting.
        Dim Id = Files.Insert(New CLS_MenuOptionInfo With {.MenuId = 5, .Clave = "K1", .ItemType = 1, .FileFullPath = "c:\a.exe", .ShortDescription = "O'Brien", .CreationDate = Today,
                              .ModificationDate = Today, .FileDate = Today, .FileSize = 10, .ProgramCode = "10", .Icon = {1, 2}, .FileData = {3, 4}})
        ' True also loads the binary columns; with False, Icon stays Nothing, as the check below
        ' shows.
        Dim Saved = Files.GetEntityObject(Id, True)
        Assert.Equal({"K1", "O'Brien", "c:\a.exe"}, {Saved.Clave, Saved.ShortDescription, Saved.FileFullPath})
        Assert.Equal({New Byte() {1, 2}, New Byte() {3, 4}}, {Saved.Icon, Saved.FileData})
        Assert.Equal(Today, Saved.CreationDate)
        Saved.ShortDescription = "Invoices"
        Saved.Icon = {5}
        ' FileData is set to Nothing while Icon changes to {5}; the update still reports one row
        ' changed.
        Saved.FileData = Nothing
        Assert.Equal(1, Files.Update(Saved))
        Saved = Files.GetEntityObject(Id, False)
        Assert.Equal("Invoices", Saved.ShortDescription)
        Assert.Null(Saved.Icon)
        Assert.Equal(New Byte() {5}, Files.GetEntityObject(Id, True).Icon)
        ' The third argument ends up in FileData, as GetOptionTable(True) shows below. Id 0
        ' matches no row, so that call returns False.
        Assert.True(Files.SaveFileAndIconData(Id, Nothing, {6}))
        Assert.False(Files.SaveFileAndIconData(0, Nothing, {6}))
        Dim Other = Files.CreateMenuOption(New CLS_MenuOptionInfo With {.MenuId = 5, .Clave = "K2", .CreationDate = Today, .ModificationDate = Today, .FileDate = Today, .FileData = {7}})
        ' FindBy with True returns the file bytes as well.
        Assert.Equal(New Byte() {7}, Files.FindBy(New CLS_MenuOptionInfo With {.Clave = "K2"}, True).Single().FileData)
        Assert.Equal(2, Files.FindBy(New CLS_MenuOptionInfo With {.MenuId = 5}, False).Count)
        Assert.Equal(2, Files.GetOptionTable().Rows.Count)
        Assert.Equal(New Byte() {6}, CType(Files.GetOptionTable(True).Rows(0)("FileData"), Byte()))
        Files.Delete(New CLS_MenuOptionInfo With {.Id = Other})
        ' A deleted Id yields an empty object with Id 0, not Nothing.
        Assert.Equal(0, Files.GetEntityObject(Other, False).Id)
        ' Inserting Nothing throws instead of writing a row.
        Assert.Throws(Of Exception)(Function() Files.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub OptionsVisibleToAUserByInitialsAndGroups()
        SqlHelper.ExecuteNonQuery("DELETE FROM T_FILE01; DELETE FROM T_FILE02", Wel)
        ' In the Pass database AR belongs to groups G1 and G2.
        SqlHelper.ExecuteNonQuery("DELETE FROM t_permiso07; INSERT INTO t_permiso07 (INICPW, group6) VALUES ('AR', 'G1'), ('AR', 'G2')", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString)
        SqlHelper.ExecuteNonQuery("INSERT INTO T_FILE01 (Clave, Modulo, FileName) VALUES ('A', 'Sales', 'a.exe'), ('B', 'Stock', 'b.exe'), ('C', 'Stock', 'c.exe')", Wel)
        ' Every option is linked to AR and P1, with groups mapped per key: A to G1, B to G2, C to
        ' G9.
        SqlHelper.ExecuteNonQuery("INSERT INTO T_FILE02 (FILE01_ID, INITIALS, PositionCode, GroupCode) SELECT Id, 'AR', 'P1', CASE Clave WHEN 'A' THEN 'G1' WHEN 'B' THEN 'G2' ELSE 'G9' END FROM T_FILE01", Wel)
        Dim Files As New CLS_FILE01()
        Assert.Equal(2, Files.GetGroupUser("AR").Rows.Count)
        ' "P%" acts as a LIKE pattern for the position, and the group is Nothing. Only options
        ' whose group is one of AR's groups appear, so C, with G9, is left out.
        Dim Visible = Files.GetOptionTableForUSer("AR", "P%", Nothing)
        Assert.Equal({"A", "B"}, Visible.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Clave"))))
    End Sub

    <Fact>
    Public Sub ModuleVariablesThroughTheirProcedures()
        SqlHelper.ExecuteNonQuery("DELETE FROM XIModuleVariables", Wel)
        ' The connection string is set on the object, not read from global configuration.
        Dim Variables As New CLS_ModuleVariablesDAL() With {.ConnectionString = Wel}
        Assert.Equal(1, Variables.Insert(New CLS_ModuleVariablesInfo With {.ModuleName = "Sales", .VariableName = "Rate", .Description = "Tax's rate", .Type = "N", .CreateDate = "2026-01-02", .Mode = "R"}))
        ' A second insert with the same module and variable name returns -1 instead of adding a
        ' row.
        Assert.Equal(-1, Variables.Insert(New CLS_ModuleVariablesInfo With {.ModuleName = "Sales", .VariableName = "Rate"}))
        Dim Loaded As New CLS_ModuleVariablesInfo With {.ModuleName = "Sales", .VariableName = "Rate"}
        ' Passing an info object to the constructor fills in that same object from the database.
        Dim Loader As New CLS_ModuleVariablesDAL(Loaded)
        Assert.Equal({"Tax's rate", "N", "R"}, {Loaded.Description, Loaded.Type, Loaded.Mode})
        Loaded.Description = "VAT"
        Assert.Equal(1, Variables.Update(Loaded))
        Assert.Equal("VAT", Variables.findBy(New CLS_ModuleVariablesInfo With {.Type = "N"}).Single().Description)
        Assert.Equal(1, Variables.GetSimpleHelpTable().Rows.Count)
        ' GetSimpleHelpTable returns every variable with no filter, and nothing with the filter
        ' "X".
        Assert.Equal(0, Variables.GetSimpleHelpTable("X").Rows.Count)
        Assert.Equal(1, Variables.Delete(Loaded))
        Assert.Null(Variables.findBy(New CLS_ModuleVariablesInfo With {.Type = "N"}))
    End Sub

    <Fact>
    Public Sub RibbonOptionLists()
        ' Three menus, including one with Id 3000, and one program row for menu 1. The option
        ' name's quote is doubled for SQL.
        SqlHelper.ExecuteNonQuery("DELETE FROM F_CFG_MENU; DELETE FROM f_cfg_menu_prog; INSERT INTO F_CFG_MENU (Id, Descripcion) VALUES (1, 'Sales'), (2, 'Stock'), (3000, 'Hidden'); INSERT INTO f_cfg_menu_prog (menu_id, program_code, Opcion) VALUES (1, '10', 'Opt''1')", Wel)
        Dim Ribbon As New CLS_RibbonConfiguration()
        ' Only 2 of the 3 menus are listed, so the Id 3000 row is left out.
        Assert.Equal(2, Ribbon.GetSimpleTable().Rows.Count)
        Assert.Equal(2, Ribbon.GetOptionMenu().Rows.Count)
        ' Only menu 2 has no program row, so it is the single unassigned menu.
        Assert.Equal(CObj(2), Ribbon.GetUnassignedOptionMenu().Rows.Cast(Of DataRow).Single()("Id"))
        ' Looks up the menu Id (1) from an option name and program code.
        Assert.Equal(1, Ribbon.GetOptionMenu("Opt'1", "10"))
    End Sub

    ''' <summary>
    ''' Clears the ribbon, then builds a page (type 1), a group (type 2) under it and an item (type
    ''' 3) under the group, all with program code "10". Each Id is found again by program code,
    ''' type, description and parent (0 for a page). The result is {page, group, item}, so callers
    ''' start from exactly three rows.
    ''' </summary>
    Private Function NewPage(Ribbon As CLS_RibbonConfiguration) As Integer()
        SqlHelper.ExecuteNonQuery("DELETE FROM F_CFG_RIBBON_ITEM", Wel)
        Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.Descripcion = "Home", .Order = 1, .ItemType = 1, .ProgramCode = "10"})
        Dim Page = CInt(Ribbon.RibbonGetElementId("10", 1, "Home", 0))
        Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.ParentId = Page, .Descripcion = "Tools", .Order = 1, .ItemType = 2, .ProgramCode = "10"})
        Dim Group = CInt(Ribbon.RibbonGetElementId("10", 2, "Tools", Page))
        Ribbon.InsertChild(New CLS_RibbonConfigurationInfo With {.ParentId = Group, .Descripcion = "Print", .MenuOptionId = 1, .Order = 1, .ItemType = 3, .ProgramCode = "10"})
        Return {Page, Group, CInt(Ribbon.RibbonGetElementId("10", 3, "Print", Group))}
    End Function

    <Fact>
    Public Sub RibbonPagesGroupsAndItems()
        Dim Ribbon As New CLS_RibbonConfiguration()
        Dim Ids = NewPage(Ribbon)
        Dim Page As DataTable = Ribbon.GetPageConfiguration("Home", "10")
        ' The page configuration has one row per group under the page, with the description in the
        ' third column.
        Assert.Equal(CObj("Tools"), Page.Rows.Cast(Of DataRow).Single()(2))
        ' A blank page name gives Nothing.
        Assert.Null(Ribbon.GetPageConfiguration(" "))
        Assert.Equal(CObj("Print"), Ribbon.RibbonGetFieldValue(Ids(2), "Descripcion"))
        ' RibbonUpdateOrder returns the number of rows changed.
        Assert.Equal(1, Ribbon.RibbonUpdateOrder(Ids(2), 5))
        Dim Item = Ribbon.RibbonGetElementById(Ids(2))
        Assert.Equal({5, 1, Ids(1)}, {Item.Order, Item.MenuOptionId, Item.ParentId})
        Item.Descripcion = "Print it"
        ' UpdateChild and UpdateParent return the Id of the element they saved.
        Assert.Equal(Ids(2), Ribbon.UpdateChild(Item))
        Dim Group = Ribbon.RibbonGetElementById(Ids(1))
        Group.Descripcion = "Tools'"
        Assert.Equal(Ids(1), Ribbon.UpdateParent(Group))
        Assert.Equal({"Print it", "Tools'"}, {Ribbon.RibbonGetElementById(Ids(2)).Descripcion, Ribbon.RibbonGetElementById(Ids(1)).Descripcion})
        Assert.Equal("10", Ribbon.FindProgramCodeItem(Ids(2)))
        ' An unknown Id gives the string "False", not Nothing or an empty string.
        Assert.Equal("False", Ribbon.FindProgramCodeItem(0))
        Assert.Null(Ribbon.RibbonGetElementById(-1))
        Assert.True(Ribbon.PageAlreadyExists("Home"))
        ' Only page descriptions count; the group "Tools'" does not.
        Assert.False(Ribbon.PageAlreadyExists("Tools'"))
        ' InsertChild and InsertParent return the new element's Id.
        Dim Copy = Ribbon.InsertChild(New CLS_RibbonConfigurationInfo With {.ParentId = Ids(1), .Descripcion = "Copy", .MenuOptionId = 2, .Order = 2, .ItemType = 3, .ProgramCode = "10"})
        Dim Second = Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.Descripcion = "Second", .Order = 2, .ItemType = 1, .ProgramCode = "10"})
        Assert.Equal({"Copy", "Second"}, {Ribbon.RibbonGetElementById(Copy).Descripcion, Ribbon.RibbonGetElementById(Second).Descripcion})
    End Sub

    <Fact>
    Public Sub RibbonIsPruned()
        Dim Ribbon As New CLS_RibbonConfiguration()
        Dim Ids = NewPage(Ribbon)
        Ribbon.InsertChild(New CLS_RibbonConfigurationInfo With {.ParentId = Ids(1), .Descripcion = "Copy", .MenuOptionId = 2, .Order = 2, .ItemType = 3, .ProgramCode = "10"})
        SqlHelper.ExecuteNonQuery("DELETE FROM f_cfg_menu_prog; INSERT INTO f_cfg_menu_prog (menu_id, program_code, Opcion) VALUES (1, '10', 'Print'), (2, '10', 'Copy')", Wel)
        ' Items under the group whose description is not in the list are deleted: Copy goes and
        ' Print stays.
        Ribbon.RibbonRemoveMissingItems(Ids(1), New List(Of String) From {"Print"})
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Copy'"))
        Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Print'"))
        Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.ParentId = Ids(0), .Descripcion = "Empty", .Order = 2, .ItemType = 2, .ProgramCode = "10"})
        Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.ParentId = Ids(0), .Descripcion = "Other", .Order = 3, .ItemType = 2, .ProgramCode = "20"})
        ' Groups under the page whose program code differs from "10" are removed, so Other goes.
        Ribbon.RibbonFixGroupProgramCode(Ids(0), "10")
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Other'"))
        ' Groups with no items are removed: Empty goes, and Tools, which holds Print, stays.
        Ribbon.RibbonRemoveEmptyGroups(Ids(0))
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Empty'"))
        Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Tools'"))
        ' This overload keeps the listed items. With Print listed, the 3 rows (page, group, item)
        ' stay; with only -1 listed, Print is removed and 2 rows remain.
        Ribbon.RibbonRemoveItems(Ids(1).ToString(), New List(Of Integer) From {Ids(2)})
        Assert.Equal(CObj(3), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM"))
        Ribbon.RibbonRemoveItems(Ids(1).ToString(), New List(Of Integer) From {-1})
        Assert.Equal(CObj(2), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM"))
        ' This overload deletes the listed Ids: removing the group leaves only the page.
        Ribbon.RibbonRemoveItems(New List(Of Integer) From {Ids(1)})
        Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM"))
        Ids = NewPage(Ribbon)
        Ribbon.InsertParent(New CLS_RibbonConfigurationInfo With {.Descripcion = "Blank", .Order = 2, .ItemType = 1, .ProgramCode = "10"})
        ' A page with no groups is removed: Blank goes and the fresh three-row page stays.
        Ribbon.RibbonRemoveEmtyPagesAndGroups()
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM WHERE Descripcion = 'Blank'"))
        Assert.Equal(CObj(3), Scalar("SELECT COUNT(*) FROM F_CFG_RIBBON_ITEM"))
    End Sub

    <Fact>
    Public Sub SessionVariableCatalogue()
        SqlHelper.ExecuteNonQuery("DELETE FROM SESS_VARS_CAT", Wel)
        Dim Variable As New CLS_SESS_VARS_CAT() With {.Module_Name = "Sales", .Var_Name = "User's", .Var_Desc = "who", .Var_Type = "S", .Var_Mode = "R"}
        ' Insert works from the instance's own properties and returns -1 on failure.
        Assert.NotEqual(-1, Variable.Insert())
        Dim Loaded As New CLS_SESS_VARS_CAT("Sales", "User's")
        Assert.Equal({"who", "S", "R"}, {Loaded.Var_Desc, Loaded.Var_Type, Loaded.Var_Mode})
        ' Insert stamps today's date as Create_Date although none was set.
        Assert.Equal(Today, Loaded.Create_Date)
        Loaded.Var_Desc = "user"
        Assert.NotEqual(-1, Loaded.Update())
        ' findBy is shared and returns Nothing, not an empty list, when nothing matches.
        Assert.Equal("user", CLS_SESS_VARS_CAT.findBy(New CLS_SESS_VARS_CAT() With {.Var_Type = "S"}).Single().Var_Desc)
        Assert.Null(CLS_SESS_VARS_CAT.findBy(New CLS_SESS_VARS_CAT() With {.Var_Type = "X"}))
        Assert.NotEqual(-1, Loaded.Delete())
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM SESS_VARS_CAT"))
    End Sub

    <Fact>
    Public Sub TaskListItems()
        SqlHelper.ExecuteNonQuery("DELETE FROM CNF_TaskList_Det", Wel)
        Dim Items As New CLS_TASKLIST_DET()
        For Order = 1 To 2
            ' Two items with orders 1 and 2 and ItemIds 11 and 12. The apostrophe in the
            ' description checks quoting.
            Items.Insert(New CLS_TaskItemInfo With {.TaskListId = 1, .ItemId = 10 + Order, .ItemDescription = "Load O'Hara " & Order, .ItemTypeId = 2, .ItemParam = "p",
                         .ItemOrder = Order, .NextItemSucc = Order + 1, .EnabledStatus = 1, .InputVariables = "in", .OutputVariables = "out"})
        Next
        ' The second argument matches ItemOrder, not ItemId.
        Dim Item = Items.GetTaskListItem(1, 1)
        Assert.Equal({"Load O'Hara 1", "p", "in", "out"}, {Item.ItemDescription, Item.ItemParam, Item.InputVariables, Item.OutputVariables})
        Item.ItemDescription = "Import"
        Assert.Equal(1, Items.Update(Item))
        Assert.Equal({"Import", "Load O'Hara 2"}, {Items.GetTaskListItem(1, 1).ItemDescription, Items.GetTaskListItem(1, 2).ItemDescription})
        ' The description filter matches part of the text; after the rename only item 2 contains
        ' "O'Hara", so the result is ItemId 12.
        Assert.Equal(12, Items.FindBy(New CLS_TaskItemInfo With {.ItemDescription = "O'Hara"}).Single().ItemId)
        Assert.Equal(1, Items.Delete(1, 2))
        Assert.Null(Items.GetTaskListItem(1, 2))
        ' ClearItems removes the list's remaining items, after which FindBy returns Nothing.
        Assert.True(Items.ClearItems(1))
        Assert.Null(Items.FindBy(New CLS_TaskItemInfo With {.TaskListId = 1}))
    End Sub

    <Fact>
    Public Sub TaskListExecutionLog()
        SqlHelper.ExecuteNonQuery("DELETE FROM TRAMITES_TRD.TL_TASKLIST_LOG", Wel)
        ' Insert takes Event_User from the global current user, so the initials set here come back
        ' as "AR" below.
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Iniciales = "AR"}
        Dim At = New Date(2026, 3, 4, 5, 6, 7)
        Dim Log As New CLS_TASKLIST_LOG() With {.TaskList_id = 7, .TaskList_Name = "Night's", .Item_Id = 1, .Item_Desc = "Load", .Item_Order = 1, .Event_Type = 2, .Event_Date = At, .Event_Desc = "ok", .Event_Result = 1}
        Assert.NotEqual(-1, Log.Insert())
        ' The constructor loads an entry by task list Id and event date.
        Dim Loaded As New CLS_TASKLIST_LOG(7, At)
        Assert.Equal({"Night's", "Load", "ok", "AR"}, {Loaded.TaskList_Name, Loaded.Item_Desc, Loaded.Event_Desc, Loaded.Event_User})
        Assert.Equal(At, Loaded.Event_Date)
        Assert.Equal(At, CLS_TASKLIST_LOG.findBy(New CLS_TASKLIST_LOG() With {.TaskList_id = 7}).Single().Event_Date)
        Assert.Null(CLS_TASKLIST_LOG.findBy(New CLS_TASKLIST_LOG() With {.TaskList_id = 8}))
        ' Under a culture with a different date format, a time with milliseconds must still
        ' round-trip exactly. The culture is restored in Finally so later tests are not affected.
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            Dim Later = New Date(2026, 3, 14, 5, 6, 7, 250)
            Assert.NotEqual(-1, New CLS_TASKLIST_LOG() With {.TaskList_id = 9, .Event_Date = Later}.Insert())
            Assert.Equal(Later, New CLS_TASKLIST_LOG(9, Later).Event_Date)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class
