''' <summary>The default books of the eBook database, the Facturak books and the book datasets.</summary>
<Collection("server")>
Public Class DefaultBookTests
    ''' <summary>
    ''' System connection string; every default book lives in this database, and all direct SQL
    ''' setup and checks use it.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' The fixture is not used. It is requested only so the class runs inside the server
    ''' collection.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    <Fact>
    Public Sub VisitsAreRecordedAndFoundWhenViewable()
        ' Insert returns the new Id. FindBy searches by the fields set on its example object, here
        ' only the IP address.
        Dim Id = New Visit With {.IpAddress07 = "10.0.0.7", .UserId07 = 42}.Insert()
        Dim Found = Visit.FindBy(New Visit With {.IpAddress07 = "10.0.0.7"})
        Assert.Equal({Id, 42}, {Found.Single().Id, Found.Single().UserId07})
        ' Once the visit's Consultable flag is 0, FindBy no longer returns it, and with nothing
        ' left it gives Nothing rather than an empty list.
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE eVisit SET Consultable = 0 WHERE Id = " & Id, Cnn)
        Assert.Null(Visit.FindBy(New Visit With {.UserId07 = 42}))
        ' A missing example object raises an exception instead of matching everything.
        Assert.Throws(Of Exception)(Function() Visit.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub BranchesAreSavedLoadedAndSearched()
        Dim Branch As New Sucursal With {.Nombre = "O'Hara", .Calle = "Juarez", .CP = 6600, .IdEstado = 9, .Telefono = "555"}
        ' Insert returns the new Id, and the constructor that takes an Id reloads the row from the
        ' database.
        Dim Id = Branch.Insert()
        Branch = New Sucursal(Id)
        ' Values containing a quote come back unchanged.
        Assert.Equal({"O'Hara", "Juarez", "555"}, {Branch.Nombre, Branch.Calle, Branch.Telefono})
        Assert.Equal({6600, 9}, {Branch.CP, Branch.IdEstado})
        Branch.Municipio = "Cuauhtemoc"
        ' Update reports one affected row for the reloaded branch.
        Assert.Equal(1, Branch.Update())
        ' FindBy combines the name and the postal code, and the result carries the municipio saved
        ' just before.
        Dim Found = Sucursal.FindBy(New Sucursal With {.Nombre = "O'Hara", .CP = 6600})
        Assert.Equal({"Cuauhtemoc", "9"}, {Found.Single().Municipio, Found.Single().IdEstado.ToString})
        Assert.Null(Sucursal.FindBy(New Sucursal With {.Calle = "Nowhere"}))
        ' Constructing with an Id that has no row throws.
        Assert.Throws(Of Exception)(Function() New Sucursal(-1))
    End Sub

    <Fact>
    Public Sub CountriesAreSavedSearchedAndListed()
        ' Insert returns the new Id, and the constructor that takes it reloads both fields.
        Dim Id = New Country With {.Name04 = "Mexico", .Abbreviation04 = "MX"}.Insert()
        Dim Saved As New Country(Id)
        Assert.Equal({"Mexico", "MX"}, {Saved.Name04, Saved.Abbreviation04})
        Saved.Name04 = "México"
        Assert.Equal(1, Saved.Update())
        ' The example abbreviation "M" finds "MX", so FindBy matches part of a value. Single also
        ' needs this country to be the only match.
        Assert.Equal(Id, Country.FindBy(New Country With {.Abbreviation04 = "M"}).Single().Id)
        ' The help table exposes the name under the column Nombre and reflects the accented
        ' update.
        Assert.Contains(Country.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) r("Nombre").ToString = "México")
        ' An Update aimed at an Id with no row returns 0 instead of throwing.
        Assert.Equal(0, New Country With {.Id = -5}.Update())
    End Sub
    <Fact>
    Public Sub CompanyDetailsAreSavedAndReadWithTheirDocumentNumber()
        Dim Companies As New CLS_CompanyDAO()
        ' Insert returns the Id of the company record. The GetEntityObject overload without
        ' arguments reads that record back.
        Dim Id = Companies.Insert(New CLS_CompanyInfo With {.RazonSocial = "Acme SA", .RFC = "ACM010101AAA", .Localidad = "Centro", .Municipio = "Monterrey", .CodigoPostal = "64000"})
        Dim Saved = Companies.GetEntityObject()
        Assert.Equal({"Acme SA", "Centro", "Monterrey", "64000"}, {Saved.RazonSocial, Saved.Localidad, Saved.Municipio, Saved.CodigoPostal})
        Assert.Equal(Id, Saved.Id)
        Saved.Web = "acme.example"
        ' Update returns 1, and the web value is visible on the next read.
        Assert.Equal(1, Companies.Update(Saved))
        Assert.Equal("acme.example", Companies.GetEntityObject().Web)
        ' After one company has been saved, GetDocumentNumber returns 1.
        Assert.Equal(1, Companies.GetDocumentNumber())
        ' Inserting Nothing throws.
        Assert.Throws(Of Exception)(Function() Companies.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub FiscalProfileIsSavedAndReadWithItsDocumentNumber()
        Dim Profiles As New CLS_CompaniaDAO()
        Dim Profile As New CLS_CompaniaInfo With {.Rfc = "ACM010101AAA", .RazonSocial = "Acme SA", .Telefono = "555"}
        ' The fiscal address object already exists on a new CLS_CompaniaInfo, so its fields can be
        ' set directly.
        Profile.DomicilioFical.Calle = "Reforma"
        Profile.DomicilioFical.CodigoPostal = "06600"
        Dim Id = Profiles.Insert(Profile)
        ' GetCompaniaInfo takes no key and reads the saved profile back, nested address included.
        Dim Saved = Profiles.GetCompaniaInfo()
        Assert.Equal({"ACM010101AAA", "Reforma", "06600"}, {Saved.Rfc, Saved.DomicilioFical.Calle, Saved.DomicilioFical.CodigoPostal})
        Assert.Equal(Id, Saved.Id)
        Saved.DomicilioFical.Municipio = "Cuauhtemoc"
        Assert.Equal(1, Profiles.Update(Saved))
        Assert.Equal("Cuauhtemoc", Profiles.GetCompaniaInfo().DomicilioFical.Municipio)
        ' Here the document number equals the profile's own Id.
        Assert.Equal(Id, Profiles.GetDocumentNumber())
        ' The table schema includes the column EmisorTelefono, which the profile's phone number is
        ' expected to map to.
        Assert.Contains("EmisorTelefono", Profiles.GetCompaniaTableSchema().Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub
    <Fact>
    Public Sub EInvoicesAreFoundByUUIDAcrossTheInvoiceBooksWithTheirRelatedDocuments()
        ' Creates a second invoice table and registers it in CONF_CTL_BLOQUE under its header
        ' table name. The UUID lookups below must search it as well as eFacturasElectronicas. Two
        ' of the first table's invoices share operation 70 of book 7.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE eFacturasElectronicas_2 (Id INT IDENTITY(1,1) PRIMARY KEY, Folio VARCHAR(50), UUID VARCHAR(50), OperationBookId INT, OperationId INT); " &
                                             "INSERT INTO CONF_CTL_BLOQUE (BLOQDS, HEADER_TABLE_NAME) VALUES ('eFacturasElectronicas_2', 'eFacturasElectronicas_2'); " &
                                             "INSERT INTO eFacturasElectronicas (Folio, UUID, OperationBookId, OperationId) VALUES ('A-1', 'U-1', 7, 70), ('A-2', 'U-2', 7, 70), ('A-3', 'U-3', 7, 71); " &
                                             "INSERT INTO eFacturasElectronicas_2 (Folio, UUID) VALUES ('B-9', 'U''9')", Cnn)
        Dim Invoices As New CLS_ComprobanteDAL()
        ' Each UUID returns its own folio.
        Assert.Equal("A-2", Invoices.GetFolioxUUID("U-2"))
        ' A match in the registered second table is found too, even though its UUID contains a
        ' quote.
        Assert.Equal("B-9", Invoices.GetFolioxUUID("U'9"))
        ' An unknown UUID gives Nothing.
        Assert.Null(Invoices.GetFolioxUUID("U-0"))
        Assert.Equal(CObj("A-3"), Invoices.GetComprobanteByUUID("U-3")("Folio"))
        ' An empty UUID throws instead of matching.
        Assert.Throws(Of Exception)(Function() Invoices.GetFolioxUUID(""))
        ' Book 7 and operation 70 give A-1 and A-2. A-3 is left out because its OperationId is 71.
        Assert.Equal({"A-1", "A-2"}, Invoices.GetDocumentosRelacionTable(7, 70).Rows.Cast(Of DataRow).Select(Function(r) r("Folio").ToString))
    End Sub

    <Fact>
    Public Sub PaymentAccountsAreSavedAndLookedUp()
        Dim Accounts As New CLS_CuentaPagoDAL()
        ' TieneRegistros is False on an empty table and True after the first insert.
        Assert.False(Accounts.TieneRegistros())
        Accounts.Insert(New CLS_CuentaPagoInfo With {.Clave = "BNK'1", .Descripcion = "Banco O'Neil", .CuentaContable = "1102"})
        ' Accounts are looked up by their Clave, and keys and descriptions with quotes round-trip
        ' unchanged.
        Dim Account = Accounts.GetEntityObject("BNK'1")
        Assert.Equal({"Banco O'Neil", "1102"}, {Account.Descripcion, Account.CuentaContable})
        Account.CuentaContable = "1103"
        ' Update returns 1, and the new ledger account shows on the next read.
        Assert.Equal(1, Accounts.Update(Account))
        Assert.Equal("1103", Accounts.GetEntityObject("BNK'1").CuentaContable)
        Assert.True(Accounts.TieneRegistros())
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE RecepcionPagosCuenta SET CuentaManifiesto = 'M-7'", Cnn)
        ' Once CuentaManifiesto is filled, the lookup by description returns that value, not the
        ' ledger account.
        Assert.Equal(CObj("M-7"), Accounts.GetCuentaByDescripcion("Banco O'Neil"))
        ' An unknown description returns an empty string, not Nothing.
        Assert.Equal(CObj(""), Accounts.GetCuentaByDescripcion("Nadie"))
        ' The help table's first row is this account, with CuentaContable in its own column.
        Assert.Equal(CObj("1103"), Accounts.GetSimpleHelpTable().Rows(0)("CuentaContable"))
        ' A Nothing key returns Nothing instead of throwing.
        Assert.Null(Accounts.GetEntityObject(Nothing))
    End Sub
    <Fact>
    Public Sub PayrollEmployeesAreSavedAndFound()
        Dim Employees As New CLS_EmployeeDAL()
        Dim Id = Employees.Insert(New CLS_EmployeeInfo With {.RFC = "PEGJ800101AB1", .Nombre = "Juan O'Pérez", .NumEmpleado = "E-7", .SalarioBaseCotApor = 350.5D,
                                                                .FechaInicioRelLaboral = New Date(2020, 3, 1), .EstatusMigracionEspirit = True})
        ' GetEmployee has an overload for a Long Id and one for an RFC string, so the Id is
        ' converted to Long here.
        Dim Saved = Employees.GetEmployee(CLng(Id))
        Assert.Equal({"Juan O'Pérez", "E-7"}, {Saved.Nombre, Saved.NumEmpleado})
        ' Decimal salary, date and Boolean fields must all survive the round trip unchanged.
        Assert.Equal(350.5D, Saved.SalarioBaseCotApor)
        Assert.Equal(New Date(2020, 3, 1), Saved.FechaInicioRelLaboral.Value)
        Assert.True(Saved.EstatusMigracionEspirit)
        Saved.Puesto = "Cajero"
        Assert.Equal(1, Employees.Update(Saved))
        ' The lookup by RFC returns the updated position.
        Assert.Equal("Cajero", Employees.GetEmployee("PEGJ800101AB1").Puesto)
        ' Employees can also be found by employee number.
        Assert.Equal(Id, Employees.GetEmployeeByNumEmpleado("E-7").Id)
        Assert.True(Employees.EmployeeExists("PEGJ800101AB1"))
        Assert.False(Employees.EmployeeExists("NOBODY"))
        ' A second employee with the same RFC is accepted without error, and EmployeeExists stays
        ' True.
        Employees.Insert(New CLS_EmployeeInfo With {.RFC = "PEGJ800101AB1", .Nombre = "Juan Pérez", .NumEmpleado = "E-8"})
        Assert.True(Employees.EmployeeExists("PEGJ800101AB1"))
        ' Inserting Nothing throws.
        Assert.Throws(Of Exception)(Function() Employees.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub EndUserAccountsAreSavedSearchedAndListed()
        Dim Users As New CLS_EndUserEmployeeDAL()
        ' The first user sets the full profile, and the second sets only the user name, name and
        ' city. GetContactsList below counts both.
        Dim Id = Users.Insert(New CLS_EmployeeUserInfo With {.UserName = "ACME.JDOE", .Password = "s3cret", .Name = "John O'Doe", .City = "Monterrey", .ClientId = 5, .IsActive = True, .DirectoryCode = "ACME", .PostCode = "06600"})
        Users.Insert(New CLS_EmployeeUserInfo With {.UserName = "ACME.ANA", .Name = "Ana", .City = "Monterrey"})
        Dim Saved = Users.GetContactInfo(Id)
        Assert.Equal({"John O'Doe", "Monterrey", "ACME"}, {Saved.Name, Saved.City, Saved.DirectoryCode})
        Assert.True(Saved.IsActive)
        Saved.Position = "Gerente"
        Assert.Equal(1, Users.Update(Saved))
        ' This GetContactInfo overload also takes the book id, which it resolves from the DAL's
        ' BookName.
        Saved = Users.GetContactInfo(Id, New CLS_Conf_Bloq().GetBookId(CLS_EndUserEmployeeDAL.BookName))
        Assert.Equal({"Gerente", "06600"}, {Saved.Position, Saved.PostCode})
        Assert.Equal(Id, Users.GetContactInfo("ACME.JDOE").Id)
        ' A login with surrounding spaces and different case still finds the user, so the lookup
        ' trims and ignores case.
        Assert.Equal(Id, Users.GetContactInfo(" acme.jdoe ").Id)
        ' A user can also be found by ClientId through GetContactInfoByClaveSupplier.
        Assert.Equal(Id, Users.GetContactInfoByClaveSupplier(5).Id)
        Assert.Equal(Id, Users.FindBy(New CLS_EmployeeUserInfo With {.City = "Monterrey", .Name = "John O'Doe"}).Single().Id)
        ' Both inserted users are listed, which assumes no other test adds users to this book.
        Assert.Equal(2, Users.GetContactsList().Count)
        ' The help table filtered by directory "ACME" returns 2 rows, and the second user, which
        ' sets no directory code, is counted too.
        Assert.Equal(2, Users.GetSimpleHelpTable("ACME", New CLS_Conf_Bloq().GetBookId(CLS_EndUserEmployeeDAL.BookName)).Rows.Count)
        ' FindBy with Nothing throws.
        Assert.Throws(Of Exception)(Function() Users.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub UserNameAndPasswordAreChecked()
        Dim Users As New CLS_EndUserEmployeeDAL()
        Dim Id = Users.Insert(New CLS_EmployeeUserInfo With {.UserName = "mgarcia", .Password = "Pa'ss"})
        ' A correct user name and password return the account, and a password containing a quote
        ' still matches.
        Assert.Equal(Id, Users.GetContactInfo("mgarcia", "Pa'ss").Id)
        ' A wrong password returns Nothing.
        Assert.Null(Users.GetContactInfo("mgarcia", "wrong"))
    End Sub

    <Fact>
    Public Sub ProductCategoriesAreSavedSearchedAndDeleted()
        Dim Categories As New CLS_ProductCategoryDAO()
        Dim BookId = New CLS_Conf_Bloq().GetBookId(CLS_ProductCategoryDAO.BookName)
        ' Insert without a book id uses the DAO's default book. The overload on the next line
        ' takes BookId explicitly and links the child to the parent's Id.
        Dim Id = Categories.Insert(New CLS_ProductCategoryInfo With {.Code = "BEB", .Name = "Bebidas", .IsActive = True})
        Dim Child = Categories.Insert(BookId, New CLS_ProductCategoryInfo With {.Code = "REF", .Name = "Refrescos", .ParentId = Id})
        Dim Saved = Categories.GetEntityObject(Child)
        Assert.Equal({"REF", "Refrescos"}, {Saved.Code, Saved.Name})
        Assert.Equal(Id, Saved.ParentId)
        ' IsActive was not set on the child, so it is stored as False.
        Assert.False(Saved.IsActive)
        Saved.IsActive = True
        Saved.Description = "Con gas"
        Assert.Equal(1, Categories.Update(Saved))
        ' Update has overloads with and without the book id, and each reports one row.
        Assert.Equal(1, Categories.Update(BookId, Saved))
        ' FindBy with only ParentId set returns just the child.
        Assert.Equal(Child, Categories.FindBy(New CLS_ProductCategoryInfo With {.ParentId = Id}).Single().Id)
        Dim Server = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.Server
        ' Builds a separate database from the eBook creation script on the same server.
        Assert.True(New CLS_Project().CreateProjectDatabase(Server, "OtherCategories", ServerFixture.Login, ServerFixture.Password, ModGlobal.eBookCreateDatabaseScript))
        ' The DAO whose ConnectionString points at that database reads and writes there only.
        Dim Other As New CLS_ProductCategoryDAO() With {.ConnectionString = SqlHelper.BuildSQLConnectionString(Server, ServerFixture.Login, ServerFixture.Password, "OtherCategories")}
        Other.Insert(New CLS_ProductCategoryInfo With {.Code = "PAN", .Name = "Panaderia"})
        Assert.Equal("PAN", Other.FindBy(New CLS_ProductCategoryInfo With {.Name = "Panaderia"}).Single().Code)
        ' The help table of the original DAO lists only Bebidas and Refrescos, not PAN, because
        ' each DAO uses its own connection.
        Assert.Equal({"Bebidas", "Refrescos"}, Categories.GetSimpleHelpTable().Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        Assert.Equal(1, Categories.Delete(BookId, Child))
        ' After Delete returns 1, the child can no longer be read.
        Assert.Null(Categories.GetEntityObject(Child))
        Assert.Throws(Of Exception)(Function() Categories.Insert(Nothing))
    End Sub
    Private Shared Function Line(Account As String, Charge As Double, Payment As Double, Reference As String) As CLS_PolizaInfo
        ' Builds one journal line with fixed department, series, entry number and period. Only the
        ' account, the charge, the credit and the reference vary between calls.
        Return New CLS_PolizaInfo With {.CveCtaContable = Account, .CveDepartamento = "10", .Cargo = Charge, .Credito = Payment, .NumReferencia = Reference,
                                        .SerieReferencia = "A", .NumPoliza = 1, .AnioProceso = 2026, .MesProceso = 3, .FechaPoliza = New Date(2026, 3, 5)}
    End Function

    <Fact>
    Public Sub JournalEntriesAreValidatedAndSavedWithFolios()
        ' Global user; the journal checks below expect the initials "ADM" in cRegisMod and the
        ' login "admin" in the audit columns.
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "admin", .Iniciales = "ADM"}
        Dim Entries As New CLS_PolizaDAL(CLS_PolizaDAL.ePolizaBookName)
        ' Giving the constructor the book name resolves the same id that CLS_Conf_Bloq returns.
        Assert.Equal(New CLS_Conf_Bloq().GetBookId(CLS_PolizaDAL.ePolizaBookName), Entries.IdBookPolizas)
        Dim Sale = New List(Of CLS_PolizaInfo) From {Line("1105", 100, 0, "F-1"), Line("4000", 0, 100, "F-1")}
        ' A balanced entry, 100 charged and 100 credited, is saved under folio "1".
        Assert.Equal("1", Entries.Save(Sale))
        Dim Tx As New CLS_SqlCommandWithTransaction(Cnn)
        ' Save inside a transaction assigns the next folio, "2", and the rows are visible only
        ' after the commit.
        Assert.Equal("2", Entries.Save(New List(Of CLS_PolizaInfo) From {Line("1102", 40, 0, "F-1"), Line("1105", 0, 40, "F-1")}, Tx))
        Tx.CommitTransaction()
        ' Folio 2 has two lines stamped ADM and numbered 1 and 2 in cTransaccion.
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM ePoliza WHERE cFolioPoliza = 2 AND cRegisMod = 'ADM' AND cTransaccion IN (1, 2)", Cnn))

        Dim Saved = SQLDisconectedSchema.ExecuteDatatable("SELECT Id FROM ePoliza WHERE cFolioPoliza = 1 ORDER BY Id", Cnn)
        ' With the stored Ids set on the lines, the next Save updates the existing rows instead of
        ' inserting new ones.
        Sale(0).Id = CInt(Saved.Rows(0)(0)) : Sale(1).Id = CInt(Saved.Rows(1)(0))
        Sale(0).CveBusqueda1 = "EDIT" : Sale(1).CveBusqueda1 = "EDIT"
        ' An update returns an empty string instead of a new folio. The table still holds 4 rows:
        ' the two lines of each folio.
        Assert.Equal("", Entries.Save(Sale))
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM ePoliza WHERE cCveBusqueda1 = 'EDIT' AND cFolioPoliza = 1 AND GUARDADO = 1", Cnn))
        Assert.Equal(CObj(4), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM ePoliza", Cnn))

        ' The edited lines still carry their folio.
        Assert.True(Entries.RegistrosTienenFolioPoliza(Sale))
        ' A single line that is not balanced is invalid.
        Assert.False(Entries.PolizaEsValida(New List(Of CLS_PolizaInfo) From {Line("1105", 100, 0, "F-2")}))
        Dim NoDepartment = {Line("1112", 100, 0, "F-2"), Line("1105", 0, 100, "F-2")}
        NoDepartment(0).CveDepartamento = Nothing
        ' The entry stays valid when only one line has no department.
        Assert.True(Entries.PolizaEsValida(NoDepartment.ToList()))
        NoDepartment(1).CveDepartamento = Nothing
        ' Once the second line also has no department, the entry is invalid.
        Assert.False(Entries.PolizaEsValida(NoDepartment.ToList()))
        ' A negative charge raises an exception instead of returning False.
        Assert.Throws(Of Exception)(Function() Entries.PolizaEsValida(New List(Of CLS_PolizaInfo) From {Line("1105", -1, 0, "F-2")}))
        ' Saving an unbalanced entry throws instead of returning an empty folio.
        Assert.Throws(Of Exception)(Function() Entries.Save(New List(Of CLS_PolizaInfo) From {Line("1105", 100, 0, "F-2")}))
    End Sub

    <Fact>
    Public Sub InvoiceBalanceIsChargesLessPayments()
        ' Account 1199, reference F-9: client B has 500 charged and 120 paid, and client C has 80
        ' paid.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO ePoliza (cCveCuenta, cNumCliente, cFolioDeRef, cCargo, cAbono) VALUES ('1199', 'B', 'F-9', 500, 0), ('1199', 'B', 'F-9', 0, 120), ('1199', 'C', 'F-9', 0, 80)", Cnn)
        Dim Entries As New CLS_PolizaDAL()
        ' Without a client, the balance is 500 − 120 − 80 = 300.
        Assert.Equal(300D, Entries.GetSaldoFactura("1199", "F-9"))
        ' For client B alone it is 500 − 120 = 380.
        Assert.Equal(380D, Entries.GetSaldoFactura("1199", "B", "F-9"))
        ' A reference with no lines gives 0.
        Assert.Equal(0D, Entries.GetSaldoFactura("1199", "F-0"))
    End Sub

    <Fact>
    Public Sub InvertLinesAreFoundByUUIDAndPeriod()
        ' UUID U-7 appears under folios 5 and 8. U-8 appears under a NULL folio and folio 3.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO INVERT (Uuid, cFolioPoliza, nEjerc, CMes) VALUES ('U-7', '5', 2026, 1), ('U-7', '8', 2026, 1), ('U-8', NULL, 2026, 2), ('U-8', '3', 2026, 2)", Cnn)
        Dim Entries As New CLS_PolizaDAL()
        ' Given folio 5 and U-7, the result is 8, the other folio recorded for that UUID.
        Assert.Equal("8", Entries.GetPolizaDelUUID("5", "U-7"))
        ' An unknown UUID gives Nothing.
        Assert.Null(Entries.GetPolizaDelUUID("5", "U-0"))
        ' For U-8 the other folio is NULL, which comes back as an empty string.
        Assert.Equal("", Entries.GetPolizaDelUUID("3", "U-8"))
        ' Year 2026 and month 1 select the two U-7 lines.
        Assert.Equal(2, CType(Entries.getPolizasInvert("INVERT", 2026, 1), DataTable).Rows.Count)
    End Sub
    Private Function NewDatasetBook(Name As String) As Integer
        ' Creates header and detail tables carrying the book columns the dataset code fills in:
        ' Book_Id, RowFlag, the insert and update audit columns, and period. Headers start with
        ' BookState 1. The pair is registered in CONF_CTL_BLOQUE under the given name, and the
        ' function returns the id resolved for it.
        SQLDisconectedSchema.ExecuteNonQuery(String.Format("CREATE TABLE {0}Hdr (Id INT IDENTITY(1,1) PRIMARY KEY, Book_Id INT, RowSelected INT, RowFlag INT, Request INT, BookState INT DEFAULT 1, " &
                                                           "DateIns DATETIME, UserIns VARCHAR(50), DateUpd DATETIME, UserUpd VARCHAR(50), Ejercicio INT, Mes INT, Cliente VARCHAR(50)); " &
                                                           "CREATE TABLE {0}Det (Id INT IDENTITY(1,1) PRIMARY KEY, Header_Id INT, Line INT, Mes INT, Ejercicio INT, Book_Id INT, RowFlag INT, " &
                                                           "DateIns DATETIME, UserIns VARCHAR(50), DateUpd DATETIME, UserUpd VARCHAR(50), Producto VARCHAR(50)); " &
                                                           "INSERT INTO CONF_CTL_BLOQUE (BLOQDS, BLOQDSC, HEADER_TABLE_NAME, DETAIL_TABLE_NAME) VALUES ('{0}', '{0}', '{0}Hdr', '{0}Det')", Name), Cnn)
        Return New CLS_Conf_Bloq().GetBookId(Name)
    End Function

    <Fact>
    Public Sub GeneratedCommandsBecomeBookCommands()
        NewDatasetBook("Quotes")
        ' SqlCommandBuilder generates plain commands from the SELECT, and the tests feed them to
        ' the GetBook*Command helpers for rewriting.
        Using Adapter As New SqlDataAdapter("SELECT * FROM QuotesHdr", Cnn), Builder As New SqlCommandBuilder(Adapter)
            Dim Insert = CLS_BookDataAdapter.GetBookInsertCommand(Builder.GetInsertCommand(True))
            Assert.Contains("SELECT SCOPE_IDENTITY() AS Id", Insert.CommandText)
            Assert.DoesNotContain(Insert.Parameters.Cast(Of SqlParameter), Function(p) p.SourceColumn = "Id")
            ' The rewritten insert appends a select of the new identity, drops the Id parameter,
            ' and uses UpdatedRowSource.Both, so the new Id is written back into the DataRow.
            Assert.Equal(UpdateRowSource.Both, Insert.UpdatedRowSource)
            Dim Delete = CLS_BookDataAdapter.GetBookDeleteCommand("QuotesHdr", Builder.GetDeleteCommand(True))
            ' The header delete binds @Id to the Id column.
            Assert.Equal("Id", Delete.Parameters("@Id").SourceColumn)
            ' The update matches rows on the original Id.
            Assert.Contains("[Id] = @Original_Id", CLS_BookDataAdapter.GetBookUpdateCommand(Builder.GetUpdateCommand(True)).CommandText)
            Dim Tx As New CLS_SqlCommandWithTransaction(Cnn)
            ' The transaction overload attaches the command to the same SqlTransaction.
            Assert.Same(Tx.Transaction, CLS_BookDataAdapter.GetBookUpdateCommand(Builder.GetUpdateCommand(True), Tx).Transaction)
            Using TxAdapter As New SqlDataAdapter(New SqlCommand("SELECT * FROM QuotesHdr", Tx.Connection, Tx.Transaction))
                TxAdapter.InsertCommand = CLS_BookDataAdapter.GetBookInsertCommand(Builder.GetInsertCommand(True), Tx)
                TxAdapter.DeleteCommand = CLS_BookDataAdapter.GetBookDeleteCommand("QuotesHdr", Builder.GetDeleteCommand(True), Tx)
                Dim Rows As New DataTable
                TxAdapter.Fill(Rows)
                Rows.Rows.Add()("Cliente") = "In Tx"
                TxAdapter.Update(Rows)
                ' After Update, the row holds the identity the server assigned inside the
                ' transaction.
                Assert.Equal(Tx.ExecuteScalar("SELECT Id FROM QuotesHdr WHERE Cliente = 'In Tx'"), Rows.Rows(0)("Id"))
                Rows.Rows(0).Delete()
                TxAdapter.Update(Rows)
                ' Deleting a header row keeps it and sets BookState to 0 rather than removing it.
                Assert.Equal(CObj(0), Tx.ExecuteScalar("SELECT BookState FROM QuotesHdr WHERE Cliente = 'In Tx'"))
            End Using
            ' The rollback leaves QuotesHdr empty for later tests.
            Tx.RollBackTransaction()
        End Using
        ' "Id = -1" loads the schema without any rows.
        Using Adapter As New SqlDataAdapter("SELECT * FROM QuotesDet WHERE Id = -1", Cnn), Builder As New SqlCommandBuilder(Adapter)
            Assert.Contains("SELECT SCOPE_IDENTITY() AS Id", CLS_BookDataAdapter.GetBookDetInsertCommand(Builder.GetInsertCommand(True)).CommandText)
            ' Unlike the header, a detail row is deleted outright by Id.
            Assert.Equal("DELETE FROM QuotesDet WHERE Id = @Id ", CLS_BookDataAdapter.GetBookDetDeleteCommand("QuotesDet", Builder.GetDeleteCommand(True)).CommandText)
        End Using
    End Sub

    <Fact>
    Public Sub BookHeaderAndDetailAreLoadedIntoADataSetAndSaved()
        ' The login stored here is what UserIns and UserUpd receive below.
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "admin", .Iniciales = "ADM"}
        Dim BookId = NewDatasetBook("Orders2")
        Dim Book As New CLS_BookDataset(BookId, "", "", True)
        Dim Header = Book.HeaderTable.NewRow()
        ' Every header value the test needs is set, ^Local^ included, before the row is added.
        Header("Cliente") = "O'Hara" : Header("Ejercicio") = 2026 : Header("Mes") = 4 : Header("^Local^") = Guid.NewGuid.ToString
        Book.HeaderTable.Rows.Add(Header)
        Dim Line = Book.DetailsTable.NewRow()
        ' The detail is linked through the dataset relation named "Det", so it follows its header
        ' when saved.
        Line("Producto") = "Tornillo" : Line.SetParentRow(Header, Book.BookDataSet.Relations("Det"))
        Book.DetailsTable.Rows.Add(Line)
        ' Update writes the header first, and its new Id is then available on the header row.
        Book.Update()
        Dim Id = CInt(Header("Id"))
        Assert.Equal(CObj("admin"), SQLDisconectedSchema.ExecuteScalar("SELECT UserIns FROM Orders2Hdr WHERE Cliente = 'O''Hara' AND Book_Id = " & BookId & " AND Id = " & Id, Cnn))
        ' The detail was saved with RowFlag 1 and with Mes 4 taken from its header, although the
        ' test never set Mes on the line.
        Assert.Equal(CObj(4), SQLDisconectedSchema.ExecuteScalar("SELECT Mes FROM Orders2Det WHERE Producto = 'Tornillo' AND RowFlag = 1 AND Header_Id = " & Id, Cnn))
        Header("Cliente") = "Zeta" : Line("Producto") = "Tuerca"
        Dim LongLine = Book.DetailsTable.NewRow()
        LongLine("Producto") = New String("x"c, 60) : LongLine.SetParentRow(Header, Book.BookDataSet.Relations("Det"))
        Book.DetailsTable.Rows.Add(LongLine)
        ' A 60-character product exceeds the VARCHAR(50) column, so the whole Update throws.
        Assert.Throws(Of Exception)(Sub() Book.Update())
        LongLine.Delete()
        ' Once the unsaved long line is deleted, the retry saves both edits.
        Book.Update()
        Assert.Equal(CObj("Zeta"), SQLDisconectedSchema.ExecuteScalar("SELECT Cliente FROM Orders2Hdr WHERE Id = " & Id, Cnn))
        Assert.Equal(CObj("Tuerca"), SQLDisconectedSchema.ExecuteScalar("SELECT Producto FROM Orders2Det WHERE Header_Id = " & Id, Cnn))

        ' Reloading with the filter "Mes = 4" and the order "Cliente" brings back the one header
        ' and its one detail.
        Book = New CLS_BookDataset(BookId, "Mes = 4", "Cliente", True)
        Assert.Equal(1, Book.DetailsTable.Rows.Count)
        Book.HeaderTable.Rows(0)("Cliente") = "Acme"
        Book.DetailsTable.Rows(0).Delete()
        Dim Tx As New CLS_SqlCommandWithTransaction(Cnn)
        ' The transaction overload saves the header edit with UserUpd "admin" and deletes the
        ' detail; the commit makes both visible.
        Book.Update(Tx)
        Tx.CommitTransaction()
        Assert.Equal(CObj("Acme"), SQLDisconectedSchema.ExecuteScalar("SELECT Cliente FROM Orders2Hdr WHERE UserUpd = 'admin' AND Id = " & Id, Cnn))
        Assert.Equal(CObj(0), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM Orders2Det", Cnn))

        ' The book can also be opened by its name.
        Book = New CLS_BookDataset("Orders2")
        Book.HeaderTable.Rows(0).Delete()
        Book.Update()
        ' Deleting the header leaves the row with BookState 0.
        Assert.Equal(CObj(0), SQLDisconectedSchema.ExecuteScalar("SELECT BookState FROM Orders2Hdr WHERE Id = " & Id, Cnn))
        ' FillTable reloads with a new filter, and one that matches nothing empties the header
        ' table.
        Book.FillTable("Cliente = 'Nadie'")
        Assert.Equal(0, Book.HeaderTable.Rows.Count)
        ' An unknown book id throws.
        Assert.Throws(Of Exception)(Function() New CLS_BookDataset(-7))
    End Sub
    Private Function NewAccount(Accounts As CLS_CuentaContableDAL, Key As String, Level As Integer, Optional Parent As Integer = 0) As Integer
        ' The description is always "Cuenta " followed by the key, and the type is always 1. A
        ' Parent of 0, the default, stores an empty parent id, and any other value stores its
        ' text.
        Return Accounts.Insert(New CLS_CuentaContableInfo With {.CveCtaContable = Key, .Descripcion = "Cuenta " & Key, .TipoCuenta = 1, .NivelSum = Level,
                                                               .IdCuentaPadre = If(Parent = 0, "", Parent.ToString), .EsDolares = "0"})
    End Function

    <Fact>
    Public Sub AccountsAreSavedAndDeletedOnlyWithoutSubAccounts()
        Dim Accounts As New CLS_CuentaContableDAL()
        Dim Parent = NewAccount(Accounts, "7000", 1)
        Dim Child = NewAccount(Accounts, "7000-01", 2, Parent)
        Dim Saved = Accounts.GetCuentaInfo("7000-01")
        Assert.Equal({"Cuenta 7000-01", Parent.ToString, "0"}, {Saved.Descripcion, Saved.IdCuentaPadre, Saved.EsDolares})
        Saved.Descripcion = "Caja chica"
        Assert.Equal(1, Accounts.Update(Saved))
        Assert.Equal("Caja chica", Accounts.GetCuentaInfo(Child).Descripcion)
        ' A parent with a sub-account cannot be deleted.
        Assert.Throws(Of Exception)(Function() Accounts.DeleteCuenta("7000"))
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE eCuentaContable SET TipoCuenta = 8 WHERE Id = " & Parent, Cnn)
        ' Type 8 does not lift the block while the child exists.
        Assert.Throws(Of Exception)(Function() Accounts.DeleteCuenta("7000"))
        ' DeleteCuentaCatalogo also refuses while the sub-account exists.
        Assert.Throws(Of Exception)(Function() Accounts.DeleteCuentaCatalogo("7000", False))
        Assert.Equal(1, Accounts.DeleteCuentaCatalogo("7000-01", False))
        ' Once the child is deleted, deleting the parent succeeds and the parent can no longer be
        ' read.
        Assert.Equal(1, Accounts.DeleteCuenta("7000"))
        Assert.Null(Accounts.GetCuentaInfo("7000"))
        Dim Catalog = NewAccount(Accounts, "7200", 1)
        NewAccount(Accounts, "7200-01", 2)
        ' 7200 becomes type 8, and its child is tied to it through the Nivel1 column. The two
        ' tables registered in eTiposCtaPrim supply the column list used to find dependants.
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE eCuentaContable SET TipoCuenta = 8 WHERE Id = " & Catalog & "; UPDATE eCuentaContable SET Nivel1 = '7200' WHERE CveCtaContable = '7200-01'; " &
            "CREATE TABLE TiposCtaCampo (NombreCampo VARCHAR(50)); INSERT INTO TiposCtaCampo VALUES ('Nivel1'); CREATE TABLE TiposCtaSinCampo (NombreCampo VARCHAR(50)); " &
            "INSERT INTO eTiposCtaPrim (AltTableName, FkTableName) VALUES ('TiposCtaCampo', 'TiposCtaSinCampo'), ('TiposCtaSinCampo', 'TiposCtaSinCampo')", Cnn)
        ' The exception message names the dependent key and its description, in the form "key -
        ' Descripcion description".
        Assert.Contains("7200-01 - Descripcion Cuenta 7200-01", Assert.Throws(Of Exception)(Function() Accounts.DeleteCuentaCatalogo("7200", True)).Message)
        Assert.Throws(Of Exception)(Function() Accounts.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub AccountsAreQueriedByLevelParentAndDescription()
        Dim Accounts As New CLS_CuentaContableDAL()
        Dim Parent = NewAccount(Accounts, "7100", 1)
        NewAccount(Accounts, "7100-01", 2, Parent)
        NewAccount(Accounts, "7100-02", 2, Parent)
        ' Both children come back, in key order.
        Assert.Equal({"7100-01", "7100-02"}, Accounts.GetCuentasByCtaPadre("7100").Rows.Cast(Of DataRow).Select(Function(r) r("CveCtaContable").ToString))
        Assert.Contains(Accounts.GetCuentasNivelX(2).Rows.Cast(Of DataRow), Function(r) r("CveCtaContable").ToString = "7100-02")
        ' No account in this book has level 8, so the table is empty.
        Assert.Empty(Accounts.GetCuentasNivel8(New CLS_Conf_Bloq().GetBookId(CLS_CuentaContableDAL.BookName)).Rows)
        Assert.Equal(CObj("7100-01"), Accounts.GetCuentaByDescripcion("Cuenta 7100-01").Rows(0)("CveCtaContable"))
        ' Level 1 gives back the key itself, and level 2 gives an empty string for this main
        ' account.
        Assert.Equal("7100", Accounts.GetCuentaPadre("7100", 1))
        Assert.Equal("", Accounts.GetCuentaPadre("7100", 2))
        ' The next sub-account of 7100 at level 2 is 7100-01.
        Assert.Equal("7100-01", Accounts.obtieneSiguienteCtaDeMayor("7100", 2))
        ' The key range from 7100 to 7100-99 holds the main account and both sub-accounts, so 3
        ' rows.
        Assert.Equal(3, Accounts.ObtenerSubCuentasDeUnaCtaMayor("7100", "7100-99").Rows.Count)
        ' The filter is used as a WHERE clause, so it returns the two 7100 sub-accounts.
        Assert.Equal(2, Accounts.GetCuentasContablesExt("CveCtaContable", "CveCtaContable LIKE '7100-%'").Rows.Count)
        Assert.Contains(Accounts.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) r("CveCtaContable").ToString = "7100")
        Dim Binding = CLS_CuentaContableDAL.GetBindingCuentas(CLS_CuentaContableDAL.BookName, "CveCtaContable", "Cuenta")
        Assert.True(Binding > 0)
        ' A second call returns the same positive id as the first instead of a new one.
        Assert.Equal(Binding, CLS_CuentaContableDAL.GetBindingCuentas(CLS_CuentaContableDAL.BookName, "CveCtaContable", "Cuenta"))
        ' An unknown parent returns Nothing.
        Assert.Null(Accounts.GetCuentasByCtaPadre("NOPE"))
    End Sub

    <Fact>
    Public Sub AccountsAreRelatedToDepartmentsInTheirBookAndView()
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE CtaDeptoHdr (Id INT IDENTITY(1,1) PRIMARY KEY, CveCtaPadre VARCHAR(50)); " &
                                             "CREATE TABLE CtaDeptoDet (Id INT IDENTITY(1,1) PRIMARY KEY, IdHeader INT, CveCtaPadre VARCHAR(50), Descripcion VARCHAR(50)); " &
                                             "INSERT INTO CONF_CTL_BLOQUE (BLOQDS, HEADER_TABLE_NAME, DETAIL_TABLE_NAME) VALUES ('CtaDepto', 'CtaDeptoHdr', 'CtaDeptoDet')", Cnn)
        Dim BookId = New CLS_Conf_Bloq().GetBookId("CtaDepto")
        Dim Grid As New DataTable
        ' One Boolean column per department. 6100 is marked for VENTAS, and 6200 for both VENTAS
        ' and COMPRAS, which makes three relations.
        Grid.Columns.Add("CveCtaPadre") : Grid.Columns.Add("VENTAS", GetType(Boolean)) : Grid.Columns.Add("COMPRAS", GetType(Boolean))
        Grid.Rows.Add("6100", True, False) : Grid.Rows.Add("6200", True, True)
        Dim Accounts As New CLS_CuentaContableDAL()
        Assert.True(Accounts.SaveRelacionCuentaDepto(Grid.Select(), BookId))
        Accounts.SaveRelacionCuentaDepto(Grid.Select(), BookId)
        ' Saving the same grid twice still gives 3 relations, with no duplicates.
        Assert.Equal(3, Accounts.GetRelacionCuentaDepto(BookId).Rows.Count)
        ' The book also holds three entries in eBookTables.
        Assert.Equal(CObj(3), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM eBookTables WHERE BookID = " & BookId, Cnn))
        Grid.Rows(0)("VENTAS") = False
        Accounts.SaveRelacionCuentaDepto(Grid.Select(), BookId)
        ' Clearing the VENTAS mark on 6100 removes its header row.
        Assert.Equal(CObj(0), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM CtaDeptoHdr WHERE CveCtaPadre = '6100'", Cnn))
        Assert.Equal(0, Accounts.GetOrCreateViewRelacCuentaDepto("vCtaDepto"))
        ' The first call creates the view and returns 0, and the second finds it and returns 1.
        Assert.Equal(1, Accounts.GetOrCreateViewRelacCuentaDepto("vCtaDepto"))
        ' The view titles each department's rows, here "Cuentas Contables Depto. COMPRAS".
        Assert.True(CInt(SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM vCtaDepto WHERE Titulo = 'Cuentas Contables Depto. COMPRAS'", Cnn)) > 0)
        ' Book id 0 throws.
        Assert.Throws(Of Exception)(Function() Accounts.GetRelacionCuentaDepto(0))
    End Sub

    <Fact>
    Public Sub LevelRecalculationProcedureIsInstalled()
        Dim Accounts As New CLS_CuentaContableDAL()
        ' Both accounts start at level 5, so any change must come from the procedure.
        Dim Parent = NewAccount(Accounts, "7300", 5)
        Dim Child = NewAccount(Accounts, "7300-01", 5, Parent)
        Assert.True(Accounts.CreateActualizaNivelesCuenta())
        ' Installing the procedure a second time also succeeds.
        Assert.True(Accounts.CreateActualizaNivelesCuenta())
        SQLDisconectedSchema.ExecuteNonQuery("EXEC spRecalculaNiveles", Cnn)
        ' After spRecalculaNiveles runs, the parent is at level 1 and its child at level 2.
        Assert.Equal({1, 2}, {Accounts.GetCuentaInfo(Parent).NivelSum, Accounts.GetCuentaInfo(Child).NivelSum})
    End Sub

    <Fact>
    Public Sub ClientAccountsAreCreatedUnderAMainAccount()
        Dim Accounts As New CLS_CuentaContableDAL()
        Dim Main = NewAccount(Accounts, "1150", 3)
        ' Three clients are inserted, but only C1 and C2 are passed to AltaCuentaBySCR below.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO U104_MT_n_Cliente (CLAVE, RAZON_SOCIAL) VALUES ('C1', 'Uno SA'), ('C2', 'Dos SA'), ('C3', 'Tres SA')", Cnn)
        Dim Ids = SQLDisconectedSchema.ExecuteDatatable("SELECT Id FROM U104_MT_n_Cliente WHERE CLAVE IN ('C1', 'C2') ORDER BY Id", Cnn).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)
        ' Takes comma-separated client Ids and a main account key.
        Assert.True(Accounts.AltaCuentaBySCR(String.Join(",", Ids), "1150"))
        ' A second identical call succeeds and creates no duplicates: 2 accounts under 1150.
        Assert.True(Accounts.AltaCuentaBySCR(String.Join(",", Ids), "1150"))
        Dim Created = Accounts.GetCuentaInfo("1150-C2")
        ' Each new account is keyed "1150-" plus the client's CLAVE, is described by the client's
        ' RAZON_SOCIAL, and points to the main account.
        Assert.Equal({"Dos SA", Main.ToString}, {Created.Descripcion, Created.IdCuentaPadre})
        ' The main account is level 3, so its sub-account is level 4.
        Assert.Equal(4, Created.NivelSum)
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM eCuentaContable WHERE CveCtaContable LIKE '1150-%'", Cnn))
        ' The new key is written back to the client row's Cuenta_Contable.
        Assert.Equal(CObj("1150-C1"), SQLDisconectedSchema.ExecuteScalar("SELECT Cuenta_Contable FROM U104_MT_n_Cliente WHERE CLAVE = 'C1'", Cnn))
        ' An empty Id list throws.
        Assert.Throws(Of Exception)(Function() Accounts.AltaCuentaBySCR("", "1150"))
    End Sub
    <Fact>
    Public Sub ClientsAreSavedFoundAndListed()
        Dim Clients As New CLS_ClientDAL()
        Dim Id = Clients.Insert(New CLS_ClientInfo With {.Clave = "CL-1", .RazonSocial = "O'Brien SA", .NombreComercial = "OBrien", .RFC = "OBR010101AB1", .IsActive = True, .CodigoPostal = 64000, .DiasCredito = 30})
        Clients.Insert(New CLS_ClientInfo With {.Clave = "CL-2", .RazonSocial = "O'Brien Hermanos", .NombreComercial = "OBH", .RFC = "OBR010101AB2", .IsActive = True})
        ' GetClient has overloads for a Long Id and for an RFC.
        Dim Saved = Clients.GetClient(CLng(Id))
        Assert.Equal({"CL-1", "O'Brien SA", "64000", "30"}, {Saved.Clave, Saved.RazonSocial, Saved.CodigoPostal.ToString, Saved.DiasCredito.ToString})
        Assert.True(Saved.IsActive)
        Saved.Web = "obrien.example"
        Assert.Equal(1, Clients.Update(Saved))
        ' UpdateObservacion changes only the notes and reports one row.
        Assert.Equal(1, Clients.UpdateObservacion(Id, "Paga a 30 días"))
        Saved = Clients.GetClient("OBR010101AB1")
        Assert.Equal({"obrien.example", "Paga a 30 días"}, {Saved.Web, Saved.Observaciones})
        Assert.True(Clients.ClientExists("OBR010101AB1"))
        Assert.False(Clients.ClientExists("NOBODY"))
        ' Given CL-1's own Id, the lookup returns CL-2 instead.
        Assert.Equal("CL-2", Clients.GetClient("OBR010101AB", Id).Clave)
        Assert.Contains(Clients.GetClients(), Function(c) c.Clave = "CL-2")
        ' FindBy matches part of the name and ignores case, so "o'brien" finds both clients.
        Assert.Equal(2, Clients.FindBy(New CLS_ClientInfo With {.RazonSocial = "o'brien"}).Count)
        Clients.Insert(New CLS_ClientInfo With {.Clave = "CL-3", .RazonSocial = "Ferretería Ñandú SA", .NombreComercial = "Ñandú", .RFC = "FNA010101AB3", .IsActive = True})
        ' The case-insensitive match also covers accented letters and ñ.
        Assert.Equal("CL-3", Clients.FindBy(New CLS_ClientInfo With {.RazonSocial = "ñandú"}).Single().Clave)
        Dim Tx As New CLS_SqlCommandWithTransaction(Cnn)
        Assert.Equal(CObj(Id), Clients.FindBy(New CLS_ClientInfo With {.RazonSocial = "O'Brien", .CodigoPostal = 64000}, Tx).Single().Id)
        ' Properties left as Nothing do not narrow the search.
        Assert.Equal(CObj(Id), Clients.FindBy(New CLS_ClientInfo With {.RazonSocial = "O'Brien SA", .CveEjecutivo = Nothing, .RegimenFiscalReceptor = Nothing}, Tx).Single().Id)
        Tx.RollBackTransaction()
        Assert.Contains(Clients.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) r("RFC").ToString = "OBR010101AB2")
        Assert.Throws(Of Exception)(Function() Clients.GetClient(-1L))
        Assert.Throws(Of Exception)(Function() Clients.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub ClientsAreFoundByRFCAndWithoutAccount()
        Dim Clients As New CLS_ClientDAL()
        ' Counted first because other tests add clients too; only one of the two new clients is
        ' expected to add to the list.
        Dim Before = CLS_ClientDAL.cxc_ObtenClientesSinCuenta().Rows.Count
        Clients.Insert(New CLS_ClientInfo With {.Clave = "CB-1", .RFC = "BRA010101AB1", .CtaDestSAT = "0123", .IsActive = True})
        Clients.Insert(New CLS_ClientInfo With {.Clave = "CB-2", .RFC = "BRA010101AB2", .ClaveCliente = "U-2", .IsActive = True})
        ' Although named by clave, this lookup finds the client by its RFC and exposes the SAT
        ' destination account column.
        Dim Row = Clients.GetClientsByClave("BRA010101AB1").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"CB-1", "0123"}, {Row("CLAVE").ToString, Row("Cxp_CD_CUENTA_destino_SAT").ToString})
        Assert.Equal(Before + 1, CLS_ClientDAL.cxc_ObtenClientesSinCuenta().Rows.Count)
    End Sub

    <Fact>
    Public Sub ClientTreeTakesNewParents()
        Dim Clients As New CLS_ClientDAL()
        Dim Id = Clients.Insert(New CLS_ClientInfo With {.Clave = "CT-1", .RFC = "CTR010101AB1", .IsActive = True})
        Dim Tree As New DataTable
        Tree.Columns.Add("EmpresaPadreId") : Tree.Columns.Add("ClienteRFC")
        ' Each tree row pairs a parent company id with a client RFC.
        Tree.Rows.Add(7, "CTR010101AB1")
        Clients.UpdateClientTree(Tree.Select())
        ' The client's EmpresaPadre becomes 7.
        Assert.Equal(7, CInt(Clients.GetClient(CLng(Id)).EmpresaPadre))
    End Sub

    ''' <summary>The general configuration and the books the production and statistics reports read: liquidation, statistics configuration and origin.</summary>
    Private Sub ReportBooks()
        ' The tables are created only if Liquidacion is missing, but the general configuration row
        ' is always rewritten with the three book ids. Either report test can therefore run first.
        SQLDisconectedSchema.ExecuteNonQuery("IF OBJECT_ID('Liquidacion', 'U') IS NULL BEGIN " &
            "CREATE TABLE Liquidacion (Id INT IDENTITY(1,1) PRIMARY KEY, ComercialId INT, BOARD_INNS INT, CloseDate DATETIME, Clave VARCHAR(50), NombreComercial VARCHAR(100), RFCType INT, " &
            "CountOrder INT, Importe DECIMAL(18,2), RoomTax DECIMAL(18,2), Rooms INT, Pax INT, Path_ENTIDADESADMON VARCHAR(50), " &
            "CorteFechasHotel INT, FechaCorte DATETIME, DetailStatisticId INT, Cantidad INT, ParentId INT, IdTrab INT); " &
            "CREATE TABLE StatConf (Id INT IDENTITY(1,1) PRIMARY KEY, StatCountOrder INT, DESCRIPTION VARCHAR(50), BOARD_INNS INT, Codigo VARCHAR(50), IdHotel INT); " &
            "CREATE TABLE Origen (Id INT IDENTITY(1,1) PRIMARY KEY, Codigo VARCHAR(50), Clave VARCHAR(50), BOARD_INNS INT, CorteFechasHotel INT, IdTrab INT); " &
            "INSERT INTO CONF_CTL_BLOQUE (BLOQDS, HEADER_TABLE_NAME) VALUES ('Liquidacion', 'Liquidacion'), ('StatConf', 'StatConf'), ('Origen', 'Origen') END; " &
            "DELETE FROM iFrontGeneralConfig; INSERT INTO iFrontGeneralConfig (FR240010BookId, TabConfBookId, Tab_EstBookId) SELECT " &
            "(SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'Liquidacion'), (SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'StatConf'), (SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE BLOQDS = 'Origen')", Cnn)
    End Sub

    <Fact>
    Public Sub ClientProductionAndStatisticsReportsSumTheLiquidations()
        ReportBooks()
        Dim Clients As New CLS_ClientDAL()
        ' H-1 is inserted through the DAL and H-2 directly; both belong to company 5, whose budget
        ' is 1000.
        Clients.Insert(New CLS_ClientInfo With {.Clave = "H-1", .NombreComercial = "Hotel Uno", .EmpresaPadre = 5, .IsActive = True})
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO U104_MT_n_Cliente (CLAVE, NOMBRE_COMERCIAL, EmpresaPadre) VALUES ('H-2', 'Hotel Dos', 5); " &
            "INSERT INTO eEmpresa (Empresa_id, Presupuesto) VALUES (5, 1000); INSERT INTO ePath (Path_ENTIDADESADMON, Descripcion) VALUES ('P1', 'Norte'); " &
            "INSERT INTO StatConf (StatCountOrder, DESCRIPTION, BOARD_INNS) VALUES (1, 'AGENCIAS', 7); " &
            "INSERT INTO Origen (Codigo, Clave, BOARD_INNS) VALUES ('AG-1', 'H-1', 7), ('AG-2', 'H-2', 7); " &
            "INSERT INTO Liquidacion (ComercialId, BOARD_INNS, CloseDate, Clave, NombreComercial, RFCType, CountOrder, Importe, RoomTax, Rooms, Pax, Path_ENTIDADESADMON) VALUES " &
            "(7, 7, '20260310', 'H-1', 'Hotel Uno', 2, 1, 100, 100, 1, 2, 'P1'), (7, 7, '20260311', 'H-1', 'Hotel Uno', 2, 1, 50, 50, 1, 1, 'P1'), " &
            "(7, 7, '20260311', 'H-2', 'Hotel Dos', 2, 1, 70, 70, 2, 2, 'P1'), (7, 7, '20260311', 'H-9', 'Sin cliente', 2, 1, 30, 30, 1, 1, 'P1')", Cnn)
        ' Board 7 over the whole month: H-9, with no client, comes first with 30, H-1 sums 100 +
        ' 50 = 150, and H-2 has 70.
        Dim Tree = Clients.GetClientTreeProduction(7, New Date(2026, 3, 1), New Date(2026, 3, 31))
        Assert.Equal({"H-9:30", "H-1:150", "H-2:70"}, Tree.Rows.Cast(Of DataRow).Select(Function(r) r("CLAVE").ToString & ":" & CDec(r("Importe")).ToString("0")))
        ' On the report day, AG-1 has 50 for the day and 150 for the month, AG-2 has 70 for both,
        ' and both rows carry company 5's budget of 1000.
        Dim Stats = Clients.GetStatisticReport(New Date(2026, 3, 11), 7, "AGENCIAS", "")
        Assert.Equal({"AG-1:50:150:1000", "AG-2:70:70:1000"}, Stats.Rows.Cast(Of DataRow).OrderBy(Function(r) r("Estadistica").ToString).
                         Select(Function(r) String.Join(":", r("Estadistica"), CDec(r("Dia")).ToString("0"), CDec(r("Mes")).ToString("0"), CDec(r("Presupuesto")).ToString("0"))))
        ' An unknown statistic name throws.
        Assert.Throws(Of Exception)(Function() Clients.GetStatisticReport(New Date(2026, 3, 11), 7, "NINGUNA", ""))
        ' GRUPOS is configured twice, and a single order-2 liquidation of 5 is added for H-2.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO StatConf (StatCountOrder, DESCRIPTION, BOARD_INNS) VALUES (2, 'GRUPOS', 7), (2, 'GRUPOS', 7); " &
            "INSERT INTO Liquidacion (ComercialId, BOARD_INNS, CloseDate, Clave, NombreComercial, RFCType, CountOrder, Importe, RoomTax, Rooms, Pax, Path_ENTIDADESADMON) VALUES (7, 7, '20260311', 'H-2', 'Hotel Dos', 2, 2, 5, 5, 1, 1, 'P1')", Cnn)
        ' Naming GRUPOS as the second statistic adds it to AG-2's day: 70 + 5 = 75, counted once
        ' despite the duplicate configuration.
        Assert.Equal(75D, CDec(Clients.GetStatisticReport(New Date(2026, 3, 11), 7, "AGENCIAS", "GRUPOS").Select("Estadistica = 'AG-2'").Single()("Dia")))
    End Sub
    <Fact>
    Public Sub ProductsAreSavedFoundAndListed()
        Dim Products As New CLS_ProductDAO()
        ' Insert returns the Id, and GetEntityObject has overloads for a Long Id and for a code.
        Dim Id = Products.Insert(New eBook.EntityObjects.DefaultBooks.CLS_ProductInfo With {.Code = "P-01", .Name = "Tornillo O'Neil", .Price = 2.5D, .CategoryId = 3, .CurrencyId = 1, .ValidaCtaContable = True, .AfectaExistencia = "1", .Descuento = "5%"})
        Products.Insert(New eBook.EntityObjects.DefaultBooks.CLS_ProductInfo With {.Code = "P-02", .Name = "Tuerca", .Price = 1D, .CategoryId = 3})
        Dim Saved = Products.GetEntityObject(CLng(Id))
        Assert.Equal({"P-01", "Tornillo O'Neil", "1", "5%"}, {Saved.Code, Saved.Name, Saved.AfectaExistencia, Saved.Descuento})
        Assert.Equal(2.5D, Saved.Price)
        Assert.True(Saved.ValidaCtaContable)
        Saved.Description = "Acero"
        Assert.Equal(1, Products.Update(Saved))
        Assert.Equal("Acero", Products.GetEntityObject("P-01").Description)
        ' Both products in category 3 come back, in code order.
        Assert.Equal({"P-01", "P-02"}, Products.FindBy(New eBook.EntityObjects.DefaultBooks.CLS_ProductInfo With {.CategoryId = 3}).Select(Function(p) p.Code))
        Dim Tx As New CLS_SqlCommandWithTransaction(Cnn)
        Assert.Equal(CLng(Id), Products.FindBy(New eBook.EntityObjects.DefaultBooks.CLS_ProductInfo With {.Name = "Tornillo O'Neil", .AfectaExistencia = "1"}, Tx).Single().Id)
        Tx.RollBackTransaction()
        ' Codes with no product are skipped, not returned as empty entries.
        Assert.Equal({"P-02"}, Products.FindByCodes(New List(Of String) From {"P-02", "P-99"}).Select(Function(p) p.Code))
        Assert.Contains(Products.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) r("Codigo").ToString = "P-02")
        ' An unknown code gives Nothing.
        Assert.Null(Products.GetEntityObject("P-99"))
        Assert.Throws(Of Exception)(Function() Products.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub ProductReportNamesCategoryAndCurrency()
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO eCurrency (Codigo, Nombre) VALUES ('MXN', 'Peso'); INSERT INTO eProductCategory (Codigo, Nombre) VALUES ('HER', 'Herramienta')", Cnn)
        Dim Products As New CLS_ProductDAO()
        Products.Insert(New eBook.EntityObjects.DefaultBooks.CLS_ProductInfo With {.Code = "R-01", .Name = "Martillo", .Price = 99D,
                                                  .CategoryId = CInt(SQLDisconectedSchema.ExecuteScalar("SELECT Id FROM eProductCategory WHERE Codigo = 'HER'", Cnn)),
                                                  .CurrencyId = CInt(SQLDisconectedSchema.ExecuteScalar("SELECT Id FROM eCurrency WHERE Codigo = 'MXN'", Cnn))})
        ' The report names the category and currency in place of their Ids.
        Dim Row = Products.GetReport().Rows.Cast(Of DataRow).Single(Function(r) r("Codigo").ToString = "R-01")
        Assert.Equal({"Martillo", "Herramienta", "Peso"}, {Row("Nombre").ToString, Row("Categoria").ToString, Row("Moneda").ToString})
    End Sub

    <Fact>
    Public Sub ProductIndexesAreCreatedOnce()
        Dim Products As New CLS_ProductDAO()
        Assert.True(Products.CreateIndexProductosNUM_DOCAndClave(Cnn))
        ' A second call also succeeds, and exactly two indexes with these names exist.
        Assert.True(Products.CreateIndexProductosNUM_DOCAndClave(Cnn))
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.indexes WHERE name IN ('IX_eProduct_NUM_DOC', 'IX_eProduct_Id_Codigo')", Cnn))
    End Sub
    <Fact>
    Public Sub WorkersAreSavedFoundAndListed()
        Dim Workers As New CLS_TrabajadorDAL()
        ' Workers are saved from CLS_ClientInfo objects.
        Workers.Insert(New CLS_ClientInfo With {.Clave = "T-0", .NombreComercial = "Base", .RFC = "BAS", .RFCType = 2, .IsActive = True})
        Dim Id = Workers.Insert(New CLS_ClientInfo With {.Clave = "T-1", .RazonSocial = "Juan O'Gorman", .NombreComercial = "Juan", .RFC = "OGJ800101", .RFCType = 2, .IsActive = True})
        Dim Saved = Workers.GetTrabajador(Id)
        Assert.Equal({"T-1", "Juan O'Gorman", Id.ToString}, {Saved.Clave, Saved.RazonSocial, Saved.Id.ToString})
        Saved.Municipio = "Monterrey"
        Assert.Equal(1, Workers.Update(Saved))
        ' FindBy ignores case and matches parts of values, so "monterrey" and "O'Gorman" find the
        ' worker.
        Assert.Equal(CObj(Id), Workers.FindBy(New CLS_ClientInfo With {.Municipio = "monterrey", .RazonSocial = "O'Gorman"}).Single().Id)
        ' The help table's DisplayField reads RFC, then " - ", then NombreComercial.
        Assert.Contains(Workers.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) r("DisplayField").ToString = "OGJ800101 - Juan")
        ' An unknown Id throws.
        Assert.Throws(Of Exception)(Function() Workers.GetTrabajador(-1))
        Assert.Throws(Of Exception)(Function() Workers.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub WorkersAreFoundByClave()
        Dim Workers As New CLS_TrabajadorDAL()
        Dim Id = Workers.Insert(New CLS_ClientInfo With {.Clave = "TC-1", .RazonSocial = "Rosa", .RFCType = 2, .IsActive = True})
        ' The lookup by clave exposes the worker's Id as IdTrab.
        Assert.Equal(CObj(Id), Workers.GetClientsByClave("TC-1").Rows.Cast(Of DataRow).Single()("IdTrab"))
    End Sub

    <Fact>
    Public Sub WorkerTreeTakesNewParents()
        Dim Workers As New CLS_TrabajadorDAL()
        Dim Parent = Workers.Insert(New CLS_ClientInfo With {.Clave = "TT-P", .RFCType = 2, .IsActive = True})
        Dim Child = Workers.Insert(New CLS_ClientInfo With {.Clave = "TT-1", .RFCType = 2, .IsActive = True})
        Dim Tree As New DataTable
        Tree.Columns.Add("Id") : Tree.Columns.Add("ParentId")
        ' Each tree row pairs a worker Id with its new parent's Id.
        Tree.Rows.Add(Child, Parent)
        Workers.UpdateTrabajadorTree(Tree.Select())
        Assert.Equal(Parent, CInt(Workers.GetTrabajador(Child).EmpresaPadre))
    End Sub

    <Fact>
    Public Sub WorkerProductionAndStatisticsReportsReadTheLiquidations()
        ReportBooks()
        Dim Workers As New CLS_TrabajadorDAL()
        Dim Parent = Workers.Insert(New CLS_ClientInfo With {.Clave = "W-P", .NombreComercial = "Matriz", .RFCType = 2, .IsActive = True})
        Dim Child = Workers.Insert(New CLS_ClientInfo With {.Clave = "W-1", .NombreComercial = "Sucursal", .RFCType = 2, .IsActive = True, .EmpresaPadre = Parent})
        Dim Other = Workers.Insert(New CLS_ClientInfo With {.Clave = "W-2", .NombreComercial = "Otra", .RFCType = 2, .IsActive = True, .EmpresaPadre = Parent})
        ' Both children get the same executive. Hotel 8 has W-1 VENTAS 40, W-2 VENTAS 60 and W-1
        ' EXTRAS 5. A W-1 VENTAS 7 is placed under hotel 9 so the reports must leave it out.
        SQLDisconectedSchema.ExecuteNonQuery(String.Format("INSERT INTO eEjecutivo (Nombre, Tipo) VALUES ('Ana', 'T'); " &
            "UPDATE MT005030 SET IdEjecutivo = (SELECT MAX(Id) FROM eEjecutivo) WHERE IdTrab IN ({0}, {1}); " &
            "INSERT INTO eEstadoCuenta (Descripcion) VALUES ('Cuenta'); " &
            "INSERT INTO StatConf (Codigo, IdHotel) VALUES ('VENTAS', 8), ('EXTRAS', 8); " &
            "INSERT INTO Origen (CorteFechasHotel, IdTrab) VALUES (8, {0}), (8, {1}); " &
            "INSERT INTO Liquidacion (Clave, CorteFechasHotel, FechaCorte, DetailStatisticId, Importe, Cantidad, ParentId, IdTrab) SELECT 'W-1', 8, '20260420', Id, 40, 2, (SELECT MAX(Id) FROM eEstadoCuenta), {0} FROM StatConf WHERE Codigo = 'VENTAS'; " &
            "INSERT INTO Liquidacion (Clave, CorteFechasHotel, FechaCorte, DetailStatisticId, Importe, Cantidad, ParentId, IdTrab) SELECT 'W-2', 8, '20260420', Id, 60, 3, (SELECT MAX(Id) FROM eEstadoCuenta), {1} FROM StatConf WHERE Codigo = 'VENTAS'; " &
            "INSERT INTO Liquidacion (Clave, CorteFechasHotel, FechaCorte, DetailStatisticId, Importe, Cantidad, ParentId, IdTrab) SELECT 'W-1', 8, '20260420', Id, 5, 1, (SELECT MAX(Id) FROM eEstadoCuenta), {0} FROM StatConf WHERE Codigo = 'EXTRAS'; " &
            "INSERT INTO Liquidacion (Clave, CorteFechasHotel, FechaCorte, DetailStatisticId, Importe, Cantidad, ParentId, IdTrab) SELECT 'W-1', 9, '20260420', Id, 7, 1, (SELECT MAX(Id) FROM eEstadoCuenta), {0} FROM StatConf WHERE Codigo = 'VENTAS'",
            Child, Other), Cnn)
        Dim Tree = Workers.GetTrabajadorTreeProduction(8, New Date(2026, 4, 1), New Date(2026, 4, 30))
        ' The parent has EmpresaPadre -1, and both children point to it. Ids below Parent belong
        ' to other tests. Distinct collapses repeated rows.
        Assert.Equal({Parent.ToString & ":-1", Child.ToString & ":" & Parent, Other.ToString & ":" & Parent},
                     Tree.Rows.Cast(Of DataRow).Where(Function(r) CInt(r(0)) >= Parent).Select(Function(r) r(0).ToString & ":" & r(1).ToString).Distinct())
        ' The root row's third and fourth columns give its clave and name.
        Assert.Equal({"W-P Matriz"}, Tree.Select("EmpresaPadre = -1 AND IdTrab = " & Parent).Select(Function(r) r(2).ToString & " " & r(3).ToString))
        Dim Stats = Workers.GetStatisticReport(New Date(2026, 4, 20), 8, "VENTAS", "")
        Assert.Equal({"40", "60"}, Stats.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Importe")).ToString("0")))
        ' VENTAS alone lists 40 and 60, and the day total is 100; hotel 9's 7 is not counted.
        Assert.Equal(100D, CDec(Stats.Rows(0)("ImporteDia")))
        Stats = Workers.GetStatisticReport(New Date(2026, 4, 20), 8, "VENTAS", "EXTRAS")
        ' Adding EXTRAS gives three rows and a day total of 40 + 60 + 5 = 105.
        Assert.Equal({3, 105}, {Stats.Rows.Count, CInt(Stats.Rows(0)("ImporteDia"))})
        ' An unknown statistic throws.
        Assert.Throws(Of Exception)(Function() Workers.GetStatisticReport(New Date(2026, 4, 20), 8, "NINGUNA", ""))
    End Sub
End Class
