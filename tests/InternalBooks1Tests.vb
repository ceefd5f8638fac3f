''' <summary>Internal books, from accounting systems to notification recipients: each book's records through its DAL, against the eBook and Minetra databases.</summary>
<Collection("server")>
Public Class InternalBooks1Tests
    ''' <summary>
    ''' System connection string used for direct setup statements and checks against the eBook
    ''' tables.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    Public Sub New(fixture As ServerFixture)
    End Sub

    <Fact>
    Public Sub AccountingSystemsAreSavedFoundByCodeAndDeleted()
        Dim Systems As New CLS_AccountingSystemDAL()
        Dim Id = Systems.Insert(New CLS_AccountingSystemInfo With {.Clave = "CONT'1", .Nombre = "Main", .IdBookPolizas = 4, .EsEmpresaConsolidadora = True})
        ' With a string, GetEntityObjects looks up by Clave. With an integer it looks up by id,
        ' and with no argument it returns the whole list.
        Dim Saved = Systems.GetEntityObjects("CONT'1")
        Assert.Equal(Id, Saved.Id)
        Assert.Equal(4, Saved.IdBookPolizas)
        Assert.True(Saved.EsEmpresaConsolidadora)
        Saved.Nombre = "Consolidated"
        Assert.Equal(1, Systems.Update(Saved))
        Assert.Equal("Consolidated", Systems.GetEntityObjects(Id).Nombre)
        Assert.Contains(Systems.GetEntityObjects(), Function(s) s.Id = Id)
        ' DataTable.Select needs the quote doubled, so this filter matches the stored code that
        ' contains one.
        Assert.Equal(CObj(Id), Systems.GetSimpleHelpTable().Select("Clave = 'CONT''1'")(0)("id"))
        ' A lowercase code is still found, so the check ignores case.
        Assert.True(Systems.VerifyCodeField("cont'1"))
        Assert.False(Systems.VerifyCodeField("NONE"))
        Systems.Delete(Id)
        Assert.Null(Systems.GetEntityObjects(Id))
        ' An empty code gives Nothing.
        Assert.Null(Systems.GetEntityObjects(""))
    End Sub

    <Fact>
    Public Sub ActiveUserSessionsAreRecordedAndRemovedByUser()
        Dim Sessions As New eBook.DataLayer.InternalBooks.CLS_ActiveUsersDAL()
        ' The start time includes minutes, so the read-back check covers the time part as well as
        ' the date.
        Dim Id = Sessions.Insert(New CLS_ActiveUsersEntity With {.UsuarioActivo = "O'Neil", .FechaDeInicio = New Date(2026, 3, 4, 10, 30, 0), .Seccion = "Sales", .IdCaptura = 12})
        Dim Saved = Sessions.GetEntityObjects(Id)
        Assert.Equal({"O'Neil", "Sales"}, {Saved.UsuarioActivo, Saved.Seccion})
        Assert.Equal(New Date(2026, 3, 4, 10, 30, 0), Saved.FechaDeInicio)
        Saved.Seccion = "Purchases"
        Assert.Equal(1, Sessions.Update(Saved))
        Assert.Equal("Purchases", Sessions.GetEntityObjects().Single(Function(s) s.Id = Id).Seccion)
        Assert.Equal(1, Sessions.GetSimpleHelpTable().Select("UsuarioActivo = 'O''Neil'").Length)
        ' Deleting by user name returns the id of the removed session.
        Assert.Equal(Id, Sessions.Delete("O'Neil"))
        Assert.Null(Sessions.GetEntityObjects(Id))
    End Sub

    <Fact>
    Public Sub AlertDefinitionsAreSavedUnderTheirBookName()
        Dim Alerts As New CLS_AlertasConfigDAL()
        ' Insert's result is not used; the id is found afterwards by title.
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "Late", .Valor = "3", .Activo = True, .IdProceso = 5})
        Dim Id = Alerts.GetId("Late")
        ' An unknown title gives 0, not Nothing.
        Assert.Equal(0, Alerts.GetId("Early"))
        Dim Saved = Alerts.GetEntityObject(Id)
        Assert.Equal({"Late", "3"}, {Saved.Titulo, Saved.Valor})
        Assert.True(Saved.Activo)
        Saved.Valor = "4"
        Assert.Equal(1, Alerts.Update(Saved))
        Assert.Equal("4", Alerts.GetEntityObject("Late").Valor)
        ' The first help row is this alert, so no other alert exists when the test runs.
        Assert.Equal(CObj(Id), Alerts.GetSimpleHelpTable().Rows(0)("Id"))
        Assert.Equal(1, Alerts.Delete(Id))
        Assert.Null(Alerts.GetEntityObject(Id))
        ' Inserting Nothing throws.
        Assert.Throws(Of Exception)(Function() Alerts.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub ActiveAndNewAlertsAreListed()
        Dim Alerts As New CLS_AlertasConfigDAL()
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "On", .Activo = True})
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "Off", .Activo = False})
        ' Only the two titles from this test are kept; of those, only the active one is listed.
        Assert.Equal({"On"}, Alerts.GetActiveAlerts().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Titulo"))).Where(Function(t) t = "On" OrElse t = "Off"))
        ' VerifyNewAlerts also returns the inactive alert.
        Assert.Contains(Alerts.VerifyNewAlerts(), Function(a) a.Titulo = "Off" AndAlso Not a.Activo)
    End Sub

    <Fact>
    Public Sub YearsAndDashboardHelpRowsAreRead()
        ' Years go in as 2026 then 2024, and the help table returns them ascending. Of three
        ' dashboard rows, only filter 1 with cod_eva TABLEROS should come back.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO Anios (Anio) VALUES (2026), (2024); INSERT INTO AyudaTablerosCrystal (Filtro, cod_eva, Clave) VALUES (1, 'TABLEROS', 'A'), (1, 'OTHER', 'B'), (2, 'TABLEROS', 'C')", Cnn)
        Assert.Equal({2024, 2026}, CLS_AniosDAL.GetSimpleHelpTable().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Anio"))))
        ' Filter 1 rules out C, and the other cod_eva rules out B, leaving A.
        Assert.Equal({"A"}, CLS_AyudaTableroslCrystalDAL.GetSimpleHelpTable(1).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Clave"))))
    End Sub

    <Fact>
    Public Sub SpecialEventHooksAreSavedAndSearched()
        Dim Id = CLS_BookSpecialEvent.Insert(New BookSpecialEventInfo With {.BookId = 8, .ViewId = 2, .EventTypeId = BookSpecialEventInfo.eEventType.AfterSave, .xBookDelegateName = "Post", .InParameters = "a"})
        Dim Saved = CLS_BookSpecialEvent.GetEntityObject(Id)
        Assert.Equal({"Post", "a"}, {Saved.xBookDelegateName, Saved.InParameters})
        Assert.Equal(BookSpecialEventInfo.eEventType.AfterSave, Saved.EventTypeId)
        Saved.xBookDelegateName = "Repost"
        ' Update here returns a Long, hence 1L.
        Assert.Equal(1L, CLS_BookSpecialEvent.Update(Saved))
        ' Book plus delegate name, or book plus event type, both find the one hook.
        Assert.Equal(Id, CLS_BookSpecialEvent.FindBy(New BookSpecialEventInfo With {.BookId = 8, .xBookDelegateName = "Repost"}).Single().Id)
        Assert.Equal(Id, CLS_BookSpecialEvent.FindBy(New BookSpecialEventInfo With {.BookId = 8, .EventTypeId = BookSpecialEventInfo.eEventType.AfterSave}).Single().Id)
        ' No match gives Nothing, while a Nothing criteria object throws.
        Assert.Null(CLS_BookSpecialEvent.FindBy(New BookSpecialEventInfo With {.BookId = 9}))
        Assert.Throws(Of Exception)(Function() CLS_BookSpecialEvent.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub TreeConfigurationsLoadTheirFieldsInOrder()
        Dim Trees As New CLS_BookTreeStructCfg()
        Dim Id = Trees.Insert(New CLS_BookTreeStructCfgInfo With {.BookId = 3, .Code = "ACC", .Title = "Accounts", .ParentFieldName = "Parent", .AllowDelete = False, .IsAccountingCatalog = True})
        ' The fields are inserted out of order, order 2 before order 1.
        CLS_BookTreeStructFields.Insert(New CLS_BookTreeStructFieldInfo With {.TreeCfgId = Id, .FieldName = "Name", .FieldDescription = "Account", .Order = 2})
        CLS_BookTreeStructFields.Insert(New CLS_BookTreeStructFieldInfo With {.TreeCfgId = Id, .FieldName = "Code", .FieldDescription = "Number", .Order = 1})
        Dim Saved = Trees.GetEntityObject(Id)
        ' FieldCfg comes back sorted by Order, so Code comes before Name.
        Assert.Equal({"Code", "Name"}, Saved.FieldCfg.Select(Function(f) f.FieldName))
        Assert.False(Saved.AllowDelete)
        ' AllowEdit was never set but reads true.
        Assert.True(Saved.AllowEdit AndAlso Saved.IsAccountingCatalog)
        Saved.Title = "Chart of accounts"
        Assert.Equal(1L, Trees.Update(Saved))
        ' "chart" finds "Chart of accounts", so the title search matches part of the text and
        ' ignores case.
        Assert.Equal(Id, Trees.FindBy(New CLS_BookTreeStructCfgInfo With {.Title = "chart", .BookId = 3}).Single().Id)
        Assert.Equal(CObj(Id), Trees.GetSimpleHelpTable().Select("Title = 'Chart of accounts'")(0)("Id"))
        Assert.Contains(Trees.GetSimpleReport().Rows.Cast(Of DataRow), Function(r) CInt(r("Id")) = Id)
        ' Delete returns a Boolean here.
        Assert.True(Trees.Delete(Id))
        Assert.Null(Trees.GetEntityObject(Id))
    End Sub

    <Fact>
    Public Sub TreeOverAUserBookIsShownAndReparented()
        ' A user book's header table with three roots under Parent 0. Identity gives Assets id 1,
        ' which the final count uses.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Hdr_Accounts (Id INT IDENTITY(1,1) PRIMARY KEY, Parent INT, Name VARCHAR(50)); INSERT INTO Hdr_Accounts (Parent, Name) VALUES (0, 'Assets'), (0, 'Cash'), (0, 'Bank')", Cnn)
        Dim BookId = New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = "Accounts", .sobrenombre = "Accounts", .HeaderTableName = "Hdr_Accounts"})
        Dim Trees As New CLS_BookTreeStructCfg()
        Dim Fields = New List(Of CLS_BookTreeStructFieldInfo) From {New CLS_BookTreeStructFieldInfo With {.FieldName = "Name", .FieldDescription = "Account"}}
        ' Columns are named by FieldDescription ("Account"), and the rows come sorted by that
        ' value, so Bank comes before Cash.
        Dim Tree = Trees.GetSimpleTreeView(BookId, "Parent", Fields)
        Assert.Equal({"Assets", "Bank", "Cash"}, Tree.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Account"))))
        Dim Moved = Tree.Select("Account <> 'Assets'")
        For Each Row In Moved
            ' Every row except Assets gets Assets as its new ParentId.
            Row("ParentId") = Tree.Select("Account = 'Assets'")(0)("Id")
        Next
        ' UpdateTreeHierarchy writes those ParentId values into the named Parent column. So Bank
        ' and Cash, 2 rows, end up under id 1.
        Assert.True(Trees.UpdateTreeHierarchy(BookId, "Parent", Moved))
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM Hdr_Accounts WHERE Parent = 1", Cnn))
        ' A Nothing field list throws.
        Assert.Throws(Of Exception)(Function() Trees.GetSimpleTreeView(BookId, "Parent", Nothing))
    End Sub

    <Fact>
    Public Sub TreeFieldsAreSearchedUpdatedAndCleared()
        ' Tree configuration 77 only owns fields, so clearing it affects just this record.
        Dim Id = CLS_BookTreeStructFields.Insert(New CLS_BookTreeStructFieldInfo With {.TreeCfgId = 77, .FieldName = "Code", .FieldDescription = "O'Code", .Order = 4})
        Dim Saved = CLS_BookTreeStructFields.GetEntityObject(Id)
        Assert.Equal("O'Code", Saved.FieldDescription)
        Saved.Order = 5
        Assert.Equal(1L, CLS_BookTreeStructFields.Update(Saved))
        ' Order together with the quoted description finds the field.
        Assert.Equal(Id, CLS_BookTreeStructFields.FindBy(New CLS_BookTreeStructFieldInfo With {.Order = 5, .FieldDescription = "O'Code"}).Single().Id)
        ' ClearPreviousFields removes every field of configuration 77, so the search afterwards
        ' returns Nothing.
        Assert.True(CLS_BookTreeStructFields.ClearPreviousFields(77))
        Assert.Null(CLS_BookTreeStructFields.FindBy(New CLS_BookTreeStructFieldInfo With {.TreeCfgId = 77}))
    End Sub

    <Fact>
    Public Sub ButtonsAreSavedFoundByPlaceAndCode()
        Dim Id = CLS_Button.Insert(New CLS_ButtonInfo With {.Code = "B1", .Description = "Post", .ProgramName = "SALES", .ProgramSectionName = "Orders", .Prompt = "O'Post",
                                                           .ProcessType = CLS_ButtonInfo.eType.StoredProcedure, .StoredProcedure = "sp_post", .IdConfiguracion = 2, .Order = 3, .Enabled = True})
        ' A button is found by program, section and prompt; the prompt holds a single quote.
        Dim Saved = CLS_Button.GetEntityObject("SALES", "Orders", "O'Post")
        Assert.Equal(Id, Saved.Id)
        Assert.Equal({"B1", "sp_post"}, {Saved.Code, Saved.StoredProcedure})
        Assert.Equal(CLS_ButtonInfo.eType.StoredProcedure, Saved.ProcessType)
        Assert.True(Saved.Enabled)
        ' UpdateAfterExecution was never set and reads false.
        Assert.False(Saved.UpdateAfterExecution)
        Saved.Description = "Post order"
        Assert.Equal(1L, CLS_Button.Update(Saved))
        Assert.Equal("Post order", CLS_Button.GetEntityObject(Id).Description)
        ' A lowercase program name still matches.
        Assert.Equal(Id, CLS_Button.FindBy(New CLS_ButtonInfo With {.ProgramName = "sales", .Order = 3}).Single().Id)
        Assert.Equal(Id, CLS_Button.GetId("B1"))
        ' FindId with the full saved button returns 0, while the next call, with only
        ' configuration, section and prompt, returns the id.
        Assert.Equal(0, CLS_Button.FindId(Saved))
        Assert.Equal(Id, CLS_Button.FindId(New CLS_ButtonInfo With {.IdConfiguracion = 2, .ProgramSectionName = "Orders", .Prompt = "O'Post"}))
        ' Delete is an instance method returning a Boolean, while the other calls are shared.
        Assert.True(New CLS_Button().Delete(Id))
        Assert.Null(CLS_Button.GetEntityObject(Id))
        Assert.Throws(Of Exception)(Function() CLS_Button.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub TheMinetraLibraryThatAProgramReferencesIsFound()
        ' The folder of the assembly holding CLS_Button. The two generated files are written there
        ' so the lookup can find them.
        Dim Folder = Path.GetDirectoryName(New Uri(GetType(CLS_Button).Assembly.CodeBase).LocalPath)
        ' A library named Minetra.Tools with version 2.1, saved to disk.
        Dim Tools = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("Minetra.Tools") With {.Version = New Version(2, 1)}, Reflection.Emit.AssemblyBuilderAccess.Save, Folder)
        Dim Tool = Tools.DefineDynamicModule("Minetra.Tools.dll", "Minetra.Tools.dll").DefineType("Tool", Reflection.TypeAttributes.Public).CreateType()
        Tools.Save("Minetra.Tools.dll")
        Dim Program = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("Satellite"), Reflection.Emit.AssemblyBuilderAccess.Save, Folder)
        ' The Program type inherits Tool, so the saved Satellite.exe references Minetra.Tools.
        Program.DefineDynamicModule("Satellite.exe", "Satellite.exe").DefineType("Program", Reflection.TypeAttributes.Public, Tool).CreateType()
        Program.Save("Satellite.exe")
        ' Asking Satellite for "Tools" returns the referenced library's file name.
        Assert.Equal("Minetra.Tools.dll", CLS_Button.GetReferenceVersionDll("Satellite", "Tools"))
        ' A name with no match, or a program that doesn't exist, gives Nothing.
        Assert.Null(CLS_Button.GetReferenceVersionDll("Satellite", "Reports"))
        Assert.Null(CLS_Button.GetReferenceVersionDll("NoSuchProgram", "Tools"))
    End Sub

    <Fact>
    Public Sub CatalogsAreSavedCheckedAndListed()
        Dim Catalogs As New CLS_CatalogoConfigDAL()
        Dim Id = Catalogs.Insert(New CLS_CatalogoConfigInfo With {.Code = "CAT'1", .Name = "Zones", .IdCatalog = 4, .IdTreeConfig = 2})
        ' GetEntityObject takes a code string here; with an id it returns one record, and with no
        ' argument a table.
        Dim Saved = Catalogs.GetEntityObject("CAT'1")
        Assert.Equal({Id, 4, 2}, {Saved.Id, Saved.IdCatalog, Saved.IdTreeConfig})
        Saved.Name = "Sales zones"
        Assert.Equal(1, Catalogs.Update(Saved))
        Assert.Equal("Sales zones", Catalogs.GetEntityObject(Id).Name)
        Assert.Contains(Catalogs.GetEntityObject().Rows.Cast(Of DataRow), Function(r) CStr(r("Name")) = "Sales zones")
        ' The code check ignores case.
        Assert.True(Catalogs.VerifyCodeField("cat'1"))
        Assert.False(Catalogs.VerifyCodeField("CAT2"))
        ' Delete's result equals the deleted id.
        Assert.Equal(Id, Catalogs.Delete(Id))
        Assert.Null(Catalogs.GetEntityObject(Id))
    End Sub

    <Fact>
    Public Sub SignatureCyclesAreSavedAndFoundByBook()
        Dim Cycles As New CLS_CicloDeFirmasDAL()
        Dim Id = Cycles.Insert(New CLS_CicloDeFirmasInfo With {.Clave = "CF1", .Nombre = "Purchases", .BookId = 21, .PermitirCancelar = True, .TipodeCiclo = 2, .ReporteLotes = 5})
        Dim Saved = Cycles.GetEntityObject("CF1")
        ' Book, cycle type and batch report round-trip; UseSchedule, never set, reads false.
        Assert.Equal({Id, 21, 2, 5}, {Saved.Id, Saved.BookId, Saved.TipodeCiclo, Saved.ReporteLotes})
        Assert.True(Saved.PermitirCancelar)
        Assert.False(Saved.UseSchedule)
        Saved.Nombre = "Purchase orders"
        Assert.Equal(1, Cycles.Update(Saved))
        Assert.Equal("Purchase orders", Cycles.GetEntityObject(Id).Nombre)
        ' getEntityObjectByBookId returns a table whose first row is this cycle.
        Assert.Equal(CObj(Id), Cycles.getEntityObjectByBookId(21).Rows(0)("Id"))
        Assert.Equal(CObj("CF1"), Cycles.GetSimpleHelpTable().Select("Id = " & Id)(0)("Clave"))
        Assert.Contains(Cycles.GetEntityObject().Rows.Cast(Of DataRow), Function(r) CInt(r("Id")) = Id)
        Assert.Equal(1, Cycles.Delete(Id))
        ' After Delete, neither the code nor the id finds the cycle.
        Assert.Null(Cycles.GetEntityObject("CF1"))
        Assert.Null(Cycles.GetEntityObject(Id))
    End Sub

    <Fact>
    Public Sub SigningProcessesOfACycleAreListed()
        ' Seeds two signing processes, and the cycle below points its terminal process at the
        ' second one.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO iProcesoDeFirma (Clave, Descripcion) VALUES ('P1', 'Close'), ('P2', 'Archive')", Cnn)
        Dim Archive = CInt(SQLDisconectedSchema.ExecuteScalar("SELECT Id FROM iProcesoDeFirma WHERE Clave = 'P2'", Cnn))
        Dim Cycles As New CLS_CicloDeFirmasDAL()
        Dim Id = Cycles.Insert(New CLS_CicloDeFirmasInfo With {.Clave = "CF2", .ProcesoTerminalCiclo = Archive})
        ' Process help rows come sorted by description, so Archive comes before Close.
        Assert.Equal({"Archive", "Close"}, Cycles.GetProcessHelpTable().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Descripcion"))))
        ' The per-cycle help returns just the cycle's terminal process.
        Assert.Equal(CObj("P2"), Cycles.GetProcessHelpById(Id).Rows.Cast(Of DataRow).Single()("Clave"))
    End Sub

    <Fact>
    Public Sub ACyclesTerminalProcedureRuns()
        Dim Cycles As New CLS_CicloDeFirmasDAL()
        ' The text runs as SQL and its first value comes back. Failing SQL yields 0 rather than an
        ' exception.
        Assert.Equal(7, Cycles.ExecuteProcedureTerminalCF("SELECT 7"))
        Assert.Equal(0, Cycles.ExecuteProcedureTerminalCF("SELECT * FROM NoSuchTable"))
    End Sub

    <Fact>
    Public Sub ContactDirectoriesAreValidatedSavedAndSearched()
        Dim Directories As New CLS_ContactDirectoryConfigDAL()
        Dim Config As New CLS_ContactDirectoryConfigInfo With {.Code = "DIR'1", .Name = "Suppliers", .BookId = 12, .IsPublic = True}
        ' A complete configuration is valid, while one without a code throws rather than returning
        ' False.
        Assert.True(Directories.ConfigurationIsValid(Config))
        Assert.Throws(Of Exception)(Function() Directories.ConfigurationIsValid(New CLS_ContactDirectoryConfigInfo With {.Name = "No code"}))
        Config.Id = Directories.Insert(Config)
        ' Inserting the same configuration again throws.
        Assert.Throws(Of Exception)(Function() Directories.Insert(Config))
        Assert.Equal(Config.Id, Directories.GetId("DIR'1"))
        Assert.True(Directories.GetDirectoryConfig(Config.Id).IsPublic)
        Config.Description = "Main suppliers"
        Assert.Equal(1, Directories.Update(Config))
        Assert.Equal("Main suppliers", Directories.GetDirectoryConfig("DIR'1").Description)
        ' Book id plus a lowercase name finds the directory.
        Assert.Equal(Config.Id, Directories.FindBy(New CLS_ContactDirectoryConfigInfo With {.BookId = 12, .Name = "suppliers"}).Single().Id)
        Assert.Equal(CObj(12), Directories.GetSimpleHelpTable().Select("Code = 'DIR''1'")(0)("BookId"))
        Assert.Equal(1, Directories.Delete(Config.Id))
        ' After Delete, GetId reports 0.
        Assert.Equal(0, Directories.GetId("DIR'1"))
    End Sub

    <Fact>
    Public Sub ADirectorysContactsAreListed()
        ' A contacts header table, registered as a book, whose names the directory help table
        ' lists in order.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Hdr_Contacts (Id INT IDENTITY(1,1) PRIMARY KEY, Name VARCHAR(50)); INSERT INTO Hdr_Contacts (Name) VALUES ('Ana'), ('Luis')", Cnn)
        Dim BookId = New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = "Contacts", .sobrenombre = "Contacts", .HeaderTableName = "Hdr_Contacts"})
        Assert.Equal({"Ana", "Luis"}, New CLS_ContactDirectoryConfigDAL().GetSimpleHelpTable(BookId).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
    End Sub

    <Fact>
    Public Sub ProcessRunsAreControlledInTheirBook()
        Dim Control As New CLS_ControlProceso_DAL()
        ' The execution key has a single quote, and the start time has seconds so the check covers
        ' the full time.
        Dim Id = Control.Insert(New CLS_ControlProceso_Info With {.ExecutionKey = "RUN'1", .StartDate = New Date(2026, 5, 6, 7, 8, 9), .MultiCompany = True})
        Dim Saved = Control.GetEntityObject("RUN'1")
        Assert.Equal(Id, Saved.Id)
        Assert.Equal(New Date(2026, 5, 6, 7, 8, 9), Saved.StartDate)
        Assert.True(Saved.MultiCompany)
        Saved.Finished = True
        Saved.EndDate = New Date(2026, 5, 6, 8, 0, 0)
        Assert.Equal(1, Control.Update(Saved))
        ' UpdateSend marks the run's notification as sent; together with the Update, both flags
        ' read true.
        Assert.Equal(1, Control.UpdateSend(Id))
        Saved = Control.GetEntityObject(Id)
        Assert.True(Saved.Finished AndAlso Saved.NotificationSent)
        Assert.Equal(New Date(2026, 5, 6, 8, 0, 0), Saved.EndDate)
        ' An empty key gives Nothing, while inserting Nothing throws.
        Assert.Null(Control.GetEntityObject(""))
        Assert.Throws(Of Exception)(Function() Control.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub ProcessRunsAreControlledInTheMinetraTables()
        Dim Minetra = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        Dim Control As New CLS_ControlProceso_DAL()
        ' While the shared ConnectionExistsDbMinetra flag is FALSE, an insert against Minetra
        ' throws.
        Assert.Throws(Of Exception)(Function() Control.Insert(New CLS_ControlProceso_Info With {.ExecutionKey = "M0"}, Minetra))
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        ' The current user's initials are what Update stamps into LastUpdatedBy, checked below.
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Iniciales = "ADM"}
        Try
            Dim Id = Control.Insert(New CLS_ControlProceso_Info With {.ExecutionKey = "M1", .StartDate = New Date(2026, 1, 2, 3, 4, 5)}, Minetra)
            Dim Saved = Control.GetEntityObject(Id, Minetra)
            Assert.Equal("M1", Saved.ExecutionKey)
            Assert.Equal(New Date(2026, 1, 2, 3, 4, 5), Saved.StartDate)
            Saved.NotificationSent = True
            Assert.Equal(1, Control.Update(Saved, Minetra))
            Assert.Equal(CObj("ADM"), SQLDisconectedSchema.ExecuteScalar("SELECT LastUpdatedBy FROM ControlProcesos WHERE Id = " & Id, Minetra))
            Assert.True(Control.GetEntityObject("M1", Minetra).NotificationSent)
            ' An unknown key changes no row and returns 0.
            Assert.Equal(0, Control.UpdateSend("M2", Minetra))
        Finally
            ' Both globals are shared by the tests, so they are reset even when an assertion
            ' fails.
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
            [GLOBAL].gUsuario = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub DashboardsAreSavedSearchedAndListed()
        Dim Dashboards As New CLS_DashboardDAL()
        Dim Id = Dashboards.Insert(New CLS_DashboardInfo With {.Name = "Sales", .XMLContent = "<d/>", .DashboardType = 2, .ReloadInterval = 60, .UpdateByChk = True})
        ' A second dashboard with the same name throws, and so does a blank name.
        Assert.Throws(Of Exception)(Function() Dashboards.Insert(New CLS_DashboardInfo With {.Name = "Sales"}))
        Assert.Throws(Of Exception)(Function() Dashboards.Insert(New CLS_DashboardInfo With {.Name = " "}))
        Dim Saved = Dashboards.GetEntityObject(Id)
        Assert.Equal({"Sales", "<d/>"}, {Saved.Name, Saved.XMLContent})
        Assert.Equal({2, 60}, {Saved.DashboardType, Saved.ReloadInterval})
        Assert.True(Saved.UpdateByChk)
        Saved.Description = "Monthly sales"
        ' Update returns a Long here.
        Assert.Equal(1L, Dashboards.Update(Saved))
        Assert.Equal(Id, Dashboards.FindBy(New CLS_DashboardInfo With {.Description = "Monthly sales"}).Single().Id)
        ' This instance is built with an explicit connection string and still finds the dashboard
        ' by name.
        Assert.Equal(Id, New CLS_DashboardDAL(Cnn).GetId("Sales"))
        ' The help table exposes the id as idDashboard and the name as NAME.
        Assert.Equal(CObj("Sales"), Dashboards.GetSimpleHelpTable().Select("idDashboard = " & Id)(0)("NAME"))
        Assert.Contains(Dashboards.GetSimpleTable().Rows.Cast(Of DataRow), Function(r) CStr(r("Description")) = "Monthly sales")
        Assert.True(Dashboards.Delete(Id))
        Assert.Null(Dashboards.GetEntityObject(Id))
    End Sub

    <Fact>
    Public Sub ExternalConnectionsAreSavedPerProgramSection()
        Dim Info As New CLS_DatabaseConnectionInfo With {.ProgramName = "SALES", .ProgramSectionName = "O'Orders", .DatabaseType = CLS_DatabaseConnectionInfo.eDatabaseType.SQLServer,
                                                         .Server = "127.0.0.1,1433", .Database = "Orders", .UserName = "u", .Password = "p"}
        Info.Id = CLS_DatabaseConnection.Insert(Info)
        Assert.Equal("Orders", CLS_DatabaseConnection.GetEntityObject(Info.Id).Database)
        Assert.Equal(Info.Id, New CLS_DatabaseConnection().GetEntityObject("SALES", "O'Orders").Id)
        Info.Database = "Orders2"
        Assert.Equal(1L, CLS_DatabaseConnection.Update(Info))
        ' A lowercase database name plus the type finds the record, so the match ignores case.
        Assert.Equal(Info.Id, CLS_DatabaseConnection.FindBy(New CLS_DatabaseConnectionInfo With {.Database = "orders2", .DatabaseType = CLS_DatabaseConnectionInfo.eDatabaseType.SQLServer}).Single().Id)
        Assert.Null(CLS_DatabaseConnection.FindBy(New CLS_DatabaseConnectionInfo With {.ProgramName = "NONE"}))
        ' No match gives Nothing, while a Nothing criteria object throws.
        Assert.Throws(Of Exception)(Function() CLS_DatabaseConnection.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub ASqlServerConnectionStringIsBuilt()
        Dim Info As New CLS_DatabaseConnectionInfo With {.DatabaseType = CLS_DatabaseConnectionInfo.eDatabaseType.SQLServer, .Database = "eBook"}
        ' Server, user and password come from the test's own connection string, so the built
        ' string can really open.
        Dim Builder As New SqlConnectionStringBuilder(Cnn)
        Info.Server = Builder.DataSource
        Info.UserName = Builder.UserID
        Info.Password = Builder.Password
        Using Connection As New SqlConnection(CLS_DatabaseConnection.GetConnectionString(Info))
            Connection.Open()
            ' The built string points at the database that was asked for.
            Assert.Equal("eBook", Connection.Database)
        End Using
        ' An info with nothing set gives an empty string, while Nothing throws.
        Assert.Equal("", CLS_DatabaseConnection.GetConnectionString(New CLS_DatabaseConnectionInfo))
        Assert.Throws(Of Exception)(Function() CLS_DatabaseConnection.GetConnectionString(Nothing))
    End Sub

    <Fact>
    Public Sub DocumentSignaturesAreSavedAndLookedUp()
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO iDocumento (Descripcion) VALUES ('Order 1')", Cnn)
        Dim Doc = CInt(SQLDisconectedSchema.ExecuteScalar("SELECT MAX(Id) FROM iDocumento", Cnn))
        Dim Signatures As New CLS_FirmaDelDocumentoDAL()
        ' Two signatures in cycle 3, in signing groups 10 and 11 with group order 1 and 2. Only
        ' the second is cancelled.
        Dim First = Signatures.Insert(New CLS_FirmaDelDocumentoInfo With {.DocId = Doc, .Ciclo = 3, .GrupoFirmante = 10, .GrupoOrden = 1, .Iniciales = "ADM", .FechaFirmado = New Date(2026, 2, 3), .FirmaEncriptada = "x1"})
        Dim Second = Signatures.Insert(New CLS_FirmaDelDocumentoInfo With {.DocId = Doc, .Ciclo = 3, .GrupoFirmante = 11, .GrupoOrden = 2, .Iniciales = "SUP", .FechaFirmado = New Date(2026, 2, 4), .Cancelada = 1})
        Dim Saved = Signatures.GetEntityObject(First)
        Assert.Equal({"ADM", "x1"}, {Saved.Iniciales, Saved.FirmaEncriptada})
        Assert.Equal(New Date(2026, 2, 3), Saved.FechaFirmado)
        Saved.Devuelto = True
        Assert.Equal(1, Signatures.Update(Saved))
        Assert.True(Signatures.GetEntityObject(First).Devuelto)
        ' Numero1evento is the column that carries the signature id in these tables.
        Assert.Equal(CObj(First), Signatures.GetEntityObjectByGrupo(10).Rows(0)("Numero1evento"))
        ' By cycle and document, both signatures come back in insertion order.
        Assert.Equal({First, Second}, Signatures.getEntityObjectByCicloDocumentoDataTable(3, Doc).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Numero1evento"))))
        ' With arguments 3, Doc and 2 the call returns the cancelled second signature. Once that
        ' signature is deleted, the same call gives Nothing.
        Dim Cancelled = Signatures.getEntityObjectByCicloDocumentoCancelar(3, Doc, 2)
        Assert.Equal({Second, 1}, {Cancelled.Id, Cancelled.Cancelada})
        Assert.Equal(1, Signatures.getEntityObjectsbyCicloGrupo(3, 11).Rows.Count)
        ' The last argument changes the result: 0 returns both signature rows, while 1 returns a
        ' single row carrying the document's description.
        Assert.Equal(2, Signatures.getEntityObjectByIdDoc(3, Doc, 0).Rows.Count)
        Assert.Equal(CObj("Order 1"), Signatures.getEntityObjectByIdDoc(3, Doc, 1).Rows.Cast(Of DataRow).Single()("Descripcion"))
        Assert.Contains(Signatures.GetEntityObject().Rows.Cast(Of DataRow), Function(r) CInt(r("Numero1evento")) = Second)
        Signatures.Delete(Second)
        Assert.Null(Signatures.getEntityObjectByCicloDocumentoCancelar(3, Doc, 2))
    End Sub

    <Fact>
    Public Sub SigningTriggersAreFoundAndRead()
        Dim Signatures As New CLS_FirmaDelDocumentoDAL()
        Assert.False(Signatures.ExistsBookTrigger(1))
        ' With no trigger on the table, the read returns just "SET NOCOUNT ON;".
        Assert.Equal("SET NOCOUNT ON;", Signatures.getTriggerData("TR_iFirmaDelDocumento_Update"))
        ' The header comment lines before BEGIN are not in the expected result. getTriggerData
        ' returns only the statement between BEGIN and END, with its line break.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TRIGGER TR_iFirmaDelDocumento_Update ON iFirmaDelDocumento AFTER UPDATE" & vbCrLf & "AS" & vbCrLf & "-- signing" & vbCrLf & "-- trigger" & vbCrLf & "BEGIN" &
                                             vbCrLf & "UPDATE iDocumento SET Descripcion = 'Signed' WHERE Id = 0;" & vbCrLf & "END", Cnn)
        Assert.True(Signatures.ExistsDefaultTrigger_Config(1))
        Assert.True(Signatures.ExistsBookTrigger(1))
        ' Only book 1 finds the trigger; book 0 doesn't.
        Assert.False(Signatures.ExistsBookTrigger(0))
        Assert.Equal("UPDATE iDocumento SET Descripcion = 'Signed' WHERE Id = 0;" & vbCrLf, Signatures.getTriggerData("TR_iFirmaDelDocumento_Update"))
    End Sub

    <Fact>
    Public Sub NotificationRecipientsAreKeptInTheirBook()
        ' The user row and the current user's initials set the context for writing recipients.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO usuario_aplicacion (Iniciales, NombreCompuesto) VALUES ('ADM', 'Admin')", Cnn)
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Iniciales = "ADM"}
        Try
            Dim Recipients As New CLS_DestinatariosNotificacion_DAL()
            Dim Id = Recipients.Insert(New CLS_DestinatariosNotificacion_Info With {.NotificationCode = "N'1", .ReceiverCode = "ana", .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.U, .ReceiverName = "Ana"})
            ' GetEntityHeader turns a row from GetDestinatarios into an info object, so both paths
            ' give the same id and type.
            Dim Saved = Recipients.GetEntityHeader(Recipients.GetDestinatarios("N'1").Rows(0))
            Assert.Equal(Id, Saved.Id)
            Assert.Equal(CLS_DestinatariosNotificacion_Info.eReceiverType.U, Saved.ReceiverType)
            Assert.Equal("Ana", Recipients.GetEntityObject(Id).ReceiverName)
            Saved.ReceiverName = "Ana María"
            Assert.Equal(1, Recipients.Update(Saved))
            Assert.Equal("Ana María", Recipients.GetEntityObject(Id).ReceiverName)
            ' Everything below that receives this transaction runs inside it, until the rollback.
            Dim Transaction As New CLS_SqlCommandWithTransaction(Cnn)
            Dim Second = Recipients.Insert(New CLS_DestinatariosNotificacion_Info With {.NotificationCode = "N'1", .ReceiverCode = "ops", .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.R}, Transaction)
            Saved.ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.A
            Assert.Equal(1, Recipients.Update(Saved, Transaction))
            ' Inside the transaction both recipients are visible.
            Assert.Equal(2, Recipients.GetDestinatarios("N'1", Transaction).Rows.Count)
            Assert.True(Recipients.Delete(Second, Transaction))
            ' The rollback undoes the insert, the update and the delete together, so only the
            ' first recipient remains, still with type U.
            Transaction.RollBackTransaction()
            Assert.Equal(CObj("U"), Recipients.GetDestinatarios("N'1").Rows.Cast(Of DataRow).Single()("ReceiverType"))
            Assert.True(Recipients.Delete(Id))
            Assert.Null(Recipients.GetEntityObject(Id))
        Finally
            [GLOBAL].gUsuario = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub NotificationRecipientsAreKeptInTheMinetraTables()
        Dim Minetra = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        Dim Recipients As New CLS_DestinatariosNotificacion_DAL()
        Dim Info As New CLS_DestinatariosNotificacion_Info With {.NotificationCode = "M1", .ReceiverCode = "ana", .ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.U}
        ' While the Minetra flag is FALSE, GetDestinatarios returns Nothing, not an empty table.
        Assert.Null(Recipients.GetDestinatarios("M1", Minetra))
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Iniciales = "ADM"}
        Try
            ' Another notification's row goes in first, so Minetra already holds a row that is not
            ' M1.
            SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO Encabezado.DestinatariosNotificacion (NotificationCode) VALUES ('M0')", Minetra)
            Info.Id = Recipients.Insert(Info, Minetra)
            Assert.Equal("ana", Recipients.GetEntityObject(Info.Id, Minetra).ReceiverCode)
            Info.ReceiverType = CLS_DestinatariosNotificacion_Info.eReceiverType.R
            Assert.Equal(1, Recipients.Update(Info, Minetra))
            Assert.Equal(CObj(Info.Id), Recipients.GetDestinatarios("M1", Minetra).Rows.Cast(Of DataRow).Single(Function(r) CStr(r("ReceiverType")) = "R")("Id"))
            Using Connection As New SqlConnection(Minetra)
                Connection.Open()
                Dim Transaction = Connection.BeginTransaction()
                ' This overload takes a plain SqlTransaction. The new id is exactly one above the
                ' previous one.
                Dim Second = Recipients.Insert(Info, Transaction)
                Assert.Equal(Info.Id + 1, Second)
                Assert.Equal(1, Recipients.Update(Info, Transaction))
                Assert.True(Recipients.Delete(Second, Transaction))
                ' The insert, update and delete are committed together, so the second row is
                ' deleted for good.
                Transaction.Commit()
            End Using
            Assert.True(Recipients.Delete(Info.Id, Minetra))
            ' Both deleted rows still exist, marked Borrado and stamped with the current user's
            ' initials. So a delete here marks the row rather than removing it.
            Assert.Equal(2, CInt(SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM Encabezado.DestinatariosNotificacion WHERE Borrado = 1 AND usuario_modifico = 'ADM'", Minetra)))
        Finally
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
            [GLOBAL].gUsuario = Nothing
        End Try
    End Sub
End Class
