''' <summary>Internal books, from the forum and month pickers to signing permissions: each book through its DAL, against the schema of the library's scripts.</summary>
<Collection("server")>
Public Class InternalBooks2Tests
    ''' <summary>
    ''' Handed in by xUnit for the "server" collection. The tests use it only to look up connection
    ''' strings for other databases by name, such as the one OnMinetra passes to its work.
    ''' </summary>
    Private ReadOnly Fixture As ServerFixture
    ''' <summary>
    ''' Read from the global configuration when the test class is created. Every Run, NewBook and
    ''' direct scalar query goes to this database, and the tests check DAL writes through it, so
    ''' they expect the DALs to use the same database.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Cnn is read again from the global
    ''' configuration every time.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>
    ''' Runs setup SQL and ignores any result. The setup strings put several statements in one call,
    ''' separated by semicolons.
    ''' </summary>
    Private Sub Run(Sql As String)
        SQLDisconectedSchema.ExecuteNonQuery(Sql, Cnn)
    End Sub

    <Fact>
    Public Sub ForumAndMonthPickersListTheirBooks()
        ' Adds one question, one topic and two months with explicit ids 1 and 2, so that the month
        ' order can be checked below.
        Run("INSERT INTO iQuestions (Name) VALUES ('How to close a month?'); INSERT INTO iForumTopic (Name) VALUES ('Accounting'); INSERT INTO Meses (Id, Name) VALUES (1, 'January'), (2, 'February')")
        ' Each picker exposes its display text in a column named "Value", and the test expects the
        ' seeded text in row 0.
        Dim Questions = New eBook.DataLayer.InternalBooks.CLS_ForumQuestionDAL().GetSimpleHelpTable()
        Assert.Equal(CObj("How to close a month?"), Questions.Rows(0)("Value"))
        Assert.Equal(CObj("Accounting"), New eBook.DataLayer.InternalBooks.CLS_ForumTopic().GetSimpleHelpTable().Rows(0)("Value"))
        ' The months picker is called on the type itself, not on an instance. The array comparison
        ' is order-sensitive, so January (Id 1) must come before February (Id 2).
        Dim Months = eBook.DataLayer.InternalBooks.CLS_MesesDAL.GetSimpleHelpTable()
        Assert.Equal({"January", "February"}, Months.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
    End Sub

    <Fact>
    Public Sub ProceduresAreCataloguedAndTheirNamesKeptUnique()
        Dim Procedures As New CLS_ProceduresDbDAL()
        Dim Info As New CLS_ProceduresDbInfo With {.Code = "P1", .Name = "usp_Close", .Description = "Closes the month", .StoredProcedure = "SELECT 1", .InteractiveMode = True, .ConfirmationMenssage = "Sure?"}
        ' Insert returns the new key. It is stored back on Info so that the Update, the lookups
        ' and the Delete below all target this row.
        Info.Id = Procedures.Insert(Info)
        Dim Saved = Procedures.GetEntityObjects(Info.Id)
        Assert.Equal({"P1", "usp_Close", "SELECT 1", "Sure?"}, {Saved.Code, Saved.Name, Saved.StoredProcedure, Saved.ConfirmationMenssage})
        Assert.True(Saved.InteractiveMode)
        ' A second insert whose name differs only in letter case must fail, so name uniqueness
        ' ignores case. Assert.Throws requires exactly System.Exception, not a derived type.
        Assert.Throws(Of Exception)(Function() Procedures.Insert(New CLS_ProceduresDbInfo With {.Name = "USP_CLOSE"}))
        Info.Description = "Closes it"
        Info.InteractiveMode = False
        ' Update returns the number of rows it changed, here 1.
        Assert.Equal(1, Procedures.Update(Info))
        ' GetEntityObjects is overloaded. It looks up by numeric Id above, by the code "P1" here,
        ' and with no argument it returns every procedure (used two lines down).
        Assert.False(Procedures.GetEntityObjects("P1").InteractiveMode)
        Assert.Equal("Closes it", Procedures.GetEntityObjectsByName("usp_Close").Description)
        Assert.Single(Procedures.GetEntityLists("P1"))
        Assert.Contains(Procedures.GetEntityObjects(), Function(p) p.Id = Info.Id)
        ' The help table keys each row by a PK_PROCEDURES_DB column, which the test matches
        ' against the saved Id.
        Assert.Contains(Procedures.GetSimpleTableHelp().Rows.Cast(Of DataRow), Function(r) CInt(r("PK_PROCEDURES_DB")) = Info.Id)
        Procedures.Delete(Info.Id)
        ' After Delete, a lookup by Id returns Nothing rather than an empty object.
        Assert.Null(Procedures.GetEntityObjects(Info.Id))
    End Sub

    <Fact>
    Public Sub SchemaUpkeepScriptsAddTheirColumnsOnce()
        ' Creates the Cuentas table and two dictionary rows under master 7001 and code 50. One row
        ' of type DICCIONARIODETALLE names the dictionary table itself; one of type COLUMNAS names
        ' Cuentas. Both carry 'U' or 'I' in CODIGO_02_5.
        Run("CREATE TABLE Cuentas (Id INT); INSERT INTO DICCIONARIODETALLE (PK_DICCIONARIO_MAESTRA, CODIGO_00_2, DICCIONARIO_TIPO, CODIGO_02_5, NAME) VALUES (7001, 50, 'DICCIONARIODETALLE', 'I', 'DICCIONARIODETALLE'), (7001, 50, 'COLUMNAS', 'U', 'Cuentas')")
        ' The procedure Id 50 matches CODIGO_00_2 above. The call is expected to return True after
        ' working on the tables listed under that code.
        Assert.True(New CLS_ProceduresDbDAL().UpdateBaseStoredProcedure(New CLS_ProceduresDbInfo With {.Id = 50, .Name = "usp_Accounts", .StoredProcedure = "CREATE PROCEDURE usp_Accounts AS SELECT 1"}))
        Dim Active = "SELECT COUNT(*) FROM sys.columns WHERE name = 'ACTIVE' AND object_id IN (OBJECT_ID('DICCIONARIODETALLE'), OBJECT_ID('Cuentas'))"
        ' A count of 2 means one ACTIVE column on each of the two tables. Assert.Equal on Objects
        ' compares boxed values with Equals, so the expected value must be a boxed Integer,
        ' matching what COUNT(*) returns.
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar(Active, Cnn))
        ' Code 51 lists one existing table, Cuentas2, and one table that does not exist.
        Run("CREATE TABLE Cuentas2 (Id INT); INSERT INTO DICCIONARIODETALLE (PK_DICCIONARIO_MAESTRA, CODIGO_00_2, DICCIONARIO_TIPO, CODIGO_02_5, NAME) VALUES (7001, 51, 'COLUMNAS', 'U', 'Cuentas2'), (7001, 51, 'COLUMNAS', 'U', 'NoSuchTable')")
        ' ThrowsAny accepts any exception type, because the failure here comes from the missing
        ' table rather than from the DAL's own checks.
        Assert.ThrowsAny(Of Exception)(Function() New CLS_ProceduresDbDAL().UpdateBaseStoredProcedure(New CLS_ProceduresDbInfo With {.Id = 51, .Name = "usp_Accounts2", .StoredProcedure = "SELECT 1"}))
        ' Cuentas2 must still have no ACTIVE column even though it is listed first. The work for
        ' code 51 is therefore expected to leave nothing behind when a later table fails.
        Assert.Equal(CObj(0), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.columns WHERE name = 'ACTIVE' AND object_id = OBJECT_ID('Cuentas2')", Cnn))
        ' The structure check on the system database returns True. Afterwards ProceduresDb must
        ' have exactly one PK_PROCEDURES_DB column, so running it does not add that column twice.
        Assert.True(New CLS_Project().FinaleBookVerificationStruct(Cnn))
        Assert.Equal(CObj(1), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.columns WHERE object_id = OBJECT_ID('ProceduresDb') AND name = 'PK_PROCEDURES_DB'", Cnn))
    End Sub

    <Fact>
    Public Sub ProgramParametersAreSavedPerProcedure()
        Dim Parameters As New CLS_ProgramParametersDAL()
        Dim Info As New CLS_ProgramParametersInfo With {.ProcedureId = 9, .Name = "Month", .Description = "Month to close", .Comparator = "=", .DefaultValue = "1",
                                                        .FieldType = "N", .IdHelp = 3, .Mandatory = True, .Read_Only = True, .Type = "I", .FatherField = "Year"}
        Info.Id = Parameters.Insert(Info)
        ' Looks a parameter up by its name and its procedure id (9) together.
        Dim Saved = Parameters.GetEntityObjects("Month", 9)
        Assert.Equal(Info.Id, Saved.Id)
        Assert.Equal({"Month to close", "=", "1", "N", "I", "Year"}, {Saved.Description, Saved.Comparator, Saved.DefaultValue, Saved.FieldType, Saved.Type, Saved.FatherField})
        ' And evaluates both Booleans; both flags must have been saved as True.
        Assert.True(Saved.Mandatory And Saved.Read_Only)
        Info.Mandatory = False
        Info.Name = "Period"
        ' The return value of this Update is not checked; the reload by Id below confirms the
        ' rename and the cleared Mandatory flag.
        Parameters.Update(Info)
        Saved = Parameters.GetEntityObjects(Info.Id)
        Assert.Equal("Period", Saved.Name)
        Assert.False(Saved.Mandatory)
        ' Lists the parameters of procedure 9, which now has exactly one.
        Assert.Single(Parameters.GetEntityObjectsList(9))
        Assert.Contains(Parameters.GetEntityObjects(), Function(p) p.Id = Info.Id)
        Assert.Equal(CObj("Month to close"), Parameters.GetSimpleTableHelp().Rows(0)("Description"))
        Parameters.Delete(Info.Id)
        Assert.Null(Parameters.GetEntityObjects(Info.Id))
        ' Passing Nothing for the name while keeping procedure 9 also yields Nothing once the
        ' parameter is deleted.
        Assert.Null(Parameters.GetEntityObjects(Nothing, 9))
    End Sub
    ''' <summary>
    ''' Adds a book row with a description and header table name and returns its identity.
    ''' SCOPE_IDENTITY comes back as a decimal, hence CInt.
    ''' </summary>
    Private Function NewBook(Name As String, Table As String) As Integer
        Return CInt(SQLDisconectedSchema.ExecuteScalar(String.Format("INSERT INTO CONF_CTL_BLOQUE (BLOQDS, HEADER_TABLE_NAME) VALUES ('{0}', '{1}'); SELECT SCOPE_IDENTITY()", Name, Table), Cnn))
    End Function

    <Fact>
    Public Sub IntegradorScreensAreSavedAndGiveTheViewOfTheirBook()
        Dim Screens As New CLS_IntegradorConfigDAL()
        ' NoAdd is left unset and reads back as 0 in the integer comparison below. SysAdd and
        ' NoDelete are stored as integers, while the three flags are Booleans.
        Dim Info As New CLS_IntegradorConfigInfo With {.Clave = "INT1", .Nombre = "Sales", .Descripcion = "Sales desk", .BookId = 4, .ViewId = 8, .UsarAgenda = True,
                                                      .ShowEmailButton = True, .SysAdd = 1, .NoDelete = 1, .AutoSummaryTypeNum = True}
        Info.Id = Screens.Insert(Info)
        Dim Saved = Screens.GetEntityObject(Info.Id)
        Assert.Equal({"INT1", "Sales", "Sales desk"}, {Saved.Clave, Saved.Nombre, Saved.Descripcion})
        ' Order matters: book 4, view 8, SysAdd 1, NoAdd 0 (never set), NoDelete 1.
        Assert.Equal({4, 8, 1, 0, 1}, {Saved.BookId, Saved.ViewId, Saved.SysAdd, Saved.NoAdd, Saved.NoDelete})
        Assert.True(Saved.UsarAgenda And Saved.ShowEmailButton And Saved.AutoSummaryTypeNum)
        Info.Nombre = "Sales floor"
        Info.ShowEmailButton = False
        ' Update returns 1 changed row. The reload by the key "INT1" below shows that
        ' GetEntityObject also accepts the key instead of the Id.
        Assert.Equal(1, Screens.Update(Info))
        Saved = Screens.GetEntityObject("INT1")
        Assert.Equal("Sales floor", Saved.Nombre)
        Assert.False(Saved.ShowEmailButton)
        Assert.Equal(Info.Id, Screens.GetId("INT1"))
        Assert.Equal(CObj("INT1"), Screens.GetSimpleReport().Rows(0)("Clave"))
        ' This table lists the screens per book; the saved screen shows up with BOOK_ID 4.
        Assert.Equal(CObj(4), Screens.GetSimpleIntegradorActualizarProyectobyBiblioteca().Rows(0)("BOOK_ID"))
        ' Passing the id of a new book whose header table is iIntegradorConfig is expected to
        ' return the saved screen's view, VIEW_ID 8.
        Assert.Equal(CObj(8), Screens.GetViewTableIntegradorBook(NewBook("Integradores", "iIntegradorConfig")).Rows(0)("VIEW_ID"))
        ' Inserting Nothing must raise exactly System.Exception.
        Assert.Throws(Of Exception)(Function() Screens.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub IntegradorTabsAreSavedSearchedAndListed()
        Dim Tabs As New CLS_IntegradorPestanasDAL()
        ' RelationType is set from the number 2 through CType. It reads back as 2 after CInt, so
        ' the enum is stored by its numeric value.
        Dim Info As New CLS_IntegradorPestanasInfo With {.BookId = 12, .PageName = "Lines", .PageDescription = "Order lines", .RelationFieldName = "OrderId",
                                                        .RelationType = CType(2, CLS_IntegradorPestanasInfo.eRelationType), .IdConfiguracion = 3, .ViewId = 5, .OrderIndex = 1, .CampoPadreRelacional = "Id"}
        Info.Id = Tabs.Insert(Info)
        Dim Saved = Tabs.GetEntityObject(Info.Id)
        Assert.Equal({"Lines", "Order lines", "OrderId", "Id"}, {Saved.PageName, Saved.PageDescription, Saved.RelationFieldName, Saved.CampoPadreRelacional})
        Assert.Equal({12, 2, 3, 5, 1}, {Saved.BookId, CInt(Saved.RelationType), Saved.IdConfiguracion, Saved.ViewId, Saved.OrderIndex})
        Info.PageDescription = "Lines of the order"
        Assert.Equal(1, Tabs.Update(Info))
        ' Finds a tab by configuration 3 and page name. An unknown name on the next line gives 0,
        ' not Nothing.
        Assert.Equal(Info.Id, Tabs.GetTabId_ByIntregadorIdAndTabName(3, "Lines"))
        Assert.Equal(0, Tabs.GetTabId_ByIntregadorIdAndTabName(3, "Other"))
        ' Matches on part of the description: "of the" finds "Lines of the order" within
        ' configuration 3, and exactly one tab comes back.
        Assert.Equal(Info.Id, Tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = 3, .PageDescription = "of the"}).Single().Id)
        ' When nothing matches, FindBy returns Nothing rather than an empty list;
        ' GetSimpleReportByIdConfig below returns an empty table instead.
        Assert.Null(Tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = 4}))
        Assert.Equal(CObj(1), Tabs.GetSimpleReport().Rows(0)("OrderIndex"))
        ' The Relacion column joins "Relacionado: " and the field name, a vbCr, then "Tipo: " and
        ' the numeric relation type. OrderId with type 2 gives "Relacionado: OrderId", vbCr,
        ' "Tipo: 2".
        Assert.Equal(CObj("Relacionado: OrderId" & vbCr & "Tipo: 2"), Tabs.GetSimpleReportByIdConfig(3).Rows(0)("Relacion"))
        Assert.Equal(0, Tabs.GetSimpleReportByIdConfig(4).Rows.Count)
        Assert.Throws(Of Exception)(Function() Tabs.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub CaptureConfigurationsKeepTheirStatusFolioAndFields()
        Dim Policies As New CLS_PolicyDAL()
        Dim Fields As New CLS_PolicyFieldConfigDAL()
        ' Creates Vouchers with one row whose RecordId is D1 and adds three text columns to
        ' cfgDocumentos. It then adds documents D1 and D2 under configuration 1 and D3 under
        ' configuration 2, with group and account values G1/100, G2/200 and G3/300.
        Run("CREATE TABLE Vouchers (Id INT IDENTITY(1,1) PRIMARY KEY, RecordId VARCHAR(20)); INSERT INTO Vouchers (RecordId) VALUES ('D1');" &
            "ALTER TABLE cfgDocumentos ADD RecordId VARCHAR(20), Grupo VARCHAR(20), Cuenta VARCHAR(20);" &
            "INSERT INTO cfgDocumentos (CODIGO, CONFIG_CAPTURAS_ID, RecordId, Grupo, Cuenta) VALUES ('D1', 1, 'x', 'G1', '100'), ('D2', 1, '', 'G2', '200'), ('D3', 2, '', 'G3', '300')")
        ' The book comes from NewBook, pointing at the Vouchers table. ActualFolio starts at 41
        ' and the status is active.
        Dim Info As New CLS_PolicyConfigInfo With {.Code = "PZ", .Name = "Daily", .ActualFolio = 41, .BookId = NewBook("Vouchers", "Vouchers"), .TemplateId = 2, .AccountingSystemId = 6, .Status = CLS_PolicyConfigInfo.eStatus.activo}
        Info.Id = Policies.Insert(Info)
        ' The new key is expected to be 1, so the policy table holds no rows when this test
        ' starts.
        Assert.Equal(1, Info.Id)
        Dim Saved = Policies.GetPolicyInfo("PZ")
        Assert.Equal(CLS_PolicyConfigInfo.eStatus.activo, Saved.Status)
        ' ActualFolio is compared as a Long; AccountingSystemId is converted with CLng so that
        ' both array elements share that type.
        Assert.Equal({41L, 6L}, {Saved.ActualFolio, CLng(Saved.AccountingSystemId)})
        Assert.Equal(CObj("Daily"), Policies.GetSimpleHelpTable().Rows(0)("Name"))
        ' The next folio is 41 + 1 = 42. The following line shows the new value is also stored on
        ' the configuration.
        Assert.Equal(42, Policies.GetNextGroupFolio(Info.Id))
        Assert.Equal(42L, Policies.GetPolicyInfo(Info.Id).ActualFolio)
        Info.Status = CLS_PolicyConfigInfo.eStatus.inactivo
        Policies.Update(Info)
        ' The inactive configuration is still returned by GetAllConfigurations but disappears from
        ' the help table on the next line, so the help table lists only active ones.
        Assert.Equal(CLS_PolicyConfigInfo.eStatus.inactivo, Policies.GetAllConfigurations().Single().Status)
        Assert.Equal(0, Policies.GetSimpleHelpTable().Rows.Count)

        ' Three field rows: RecordId flagged as the capture id, Grupo as the group field, and
        ' Cuenta as a charge of field type T.
        For Each Field In {New CLS_PolicyFieldConfigInfo With {.FieldName = "RecordId", .SectionType = "E", .IsIdCaptura = True},
                           New CLS_PolicyFieldConfigInfo With {.FieldName = "Grupo", .SectionType = "E", .IsGroup = True},
                           New CLS_PolicyFieldConfigInfo With {.FieldName = "Cuenta", .SectionType = "E", .FieldType = "T", .IsCharge = True}}
            Field.ConfigurationId = Info.Id
            Field.Id = Fields.Insert(Field)
        Next
        ' The configuration id is passed as a string. The list comes back in insert order, so
        ' index 2 is Cuenta.
        Dim Config = Fields.GetFieldsConfiguration(CStr(Info.Id))
        Assert.Equal({"RecordId", "Grupo"}, {Policies.GetIdCapturaField(Config).FieldName, Policies.GetGroupField(Config).FieldName})
        Assert.True(Config(2).IsCharge)
        Assert.False(Config(2).IsCredit)
        Config(2).IsCredit = True
        Fields.Update(Config(2))
        Assert.True(Fields.GetFieldsConfiguration(CStr(Info.Id))(2).IsCredit)
        ' Uses the configuration and its fields to list the group and account values of the
        ' documents.
        Dim Groups = Policies.GetGroupHelpDocuments(Info, Config)
        ' Only the two configuration-1 documents come back, G1|100 and G2|200; D3 under
        ' configuration 2 does not. The values are sorted before comparing so that row order does
        ' not matter.
        Assert.Equal({"G1|100", "G2|200"}, Groups.Rows.Cast(Of DataRow).Select(Function(r) r("Grupo") & "|" & r("Cuenta")).OrderBy(Function(g) g).ToArray())
        ' With only the first field (RecordId) there is no group field in the list, and the call
        ' must raise exactly System.Exception.
        Assert.Throws(Of Exception)(Function() Policies.GetGroupHelpDocuments(Info, Config.Take(1).ToList()))
        ' ClearFields returns True and removes every field row of the configuration; the reload
        ' that follows is empty.
        Assert.True(Fields.ClearFields(Info.Id))
        Assert.Empty(Fields.GetFieldsConfiguration(CStr(Info.Id)))
    End Sub
    <Fact>
    Public Sub IntegratorConfigurationsAreSavedWithPagesBoundAndSoftDeleted()
        Dim Integrators As New CLS_IntegratorConfig_DAL()
        ' Seeds pages for two keys, IC1 and IC2, and one subset for IC1, so that the reload can
        ' prove the pages are filtered by key.
        Run("INSERT INTO eIntegratorPage (CLAVE_INTEGRADOR, NOMBRE) VALUES ('IC1', 'Main'), ('IC2', 'Other'); INSERT INTO eIntegratorSubset (CLAVE_INTEGRADOR, NOMBRE) VALUES ('IC1', 'Open')")
        ' SummaryTypeNum is left unset and reads back False. AddProcessId is 1, while the edit and
        ' delete processes are set later.
        Dim Info As New CLS_IntegratorConfig_Info With {.Key = "IC1", .Name = "Orders", .Description = "Order desk", .ShowEmailButton = True, .UseSchedule = True, .BookName = "Orders",
                                                       .ViewKey = "V1", .ScheduleKey = "S1", .AddProcessId = 1, .RefreshDataTime = 30}
        Info.Id = Integrators.Insert(Info)
        Dim Saved = Integrators.GetIntegratorConfig(Info.Id)
        Assert.Equal({"IC1", "Orders", "Order desk", "Orders", "V1", "S1"}, {Saved.Key, Saved.Name, Saved.Description, Saved.BookName, Saved.ViewKey, Saved.ScheduleKey})
        Assert.True(Saved.ShowEmailButton And Saved.UseSchedule)
        Assert.False(Saved.SummaryTypeNum)
        Assert.Equal({1, 30}, {Saved.AddProcessId, Saved.RefreshDataTime})
        ' Only the IC1 page "Main" is attached; the IC2 page is left out.
        Assert.Equal(CObj("Main"), Saved.Pages.Rows.Cast(Of DataRow).Single()("NOMBRE"))
        Assert.Equal(CObj("Open"), Saved.Subsets.Rows.Cast(Of DataRow).Single()("NOMBRE"))
        Info.Name = "All orders"
        Assert.Equal(1, Integrators.Update(Info))
        Assert.Equal("All orders", Integrators.GetIntegratorConfig("IC1").Name)
        Assert.Equal(Info.Id, Integrators.GetId("IC1"))
        Assert.Equal(CObj("IC1"), Integrators.GetSimpleReport().Rows(0)("CLAVE_INTEGRADOR"))

        Info.EditProcessId = 7
        Info.DeleteProcessId = 8
        ' Saves the process button bindings and returns 1 changed row. The reload shows the Add
        ' process stays 1 while Edit becomes 7 and Delete becomes 8.
        Assert.Equal(1, Integrators.SaveBindingProcessButtons(Info))
        Saved = Integrators.GetIntegratorConfig("IC1")
        Assert.Equal({1, 7, 8}, {Saved.AddProcessId, Saved.EditProcessId, Saved.DeleteProcessId})
        ' An empty info with no key or Id changes no rows and returns 0.
        Assert.Equal(0, Integrators.SaveBindingProcessButtons(New CLS_IntegratorConfig_Info))

        ' Delete by key returns 1. Afterwards a lookup by the old Id gives Nothing, but a lookup
        ' by key still finds the row with its Id negated: if the Id was 3, it reads back as -3.
        Assert.Equal(1, Integrators.Delete("IC1"))
        Assert.Null(Integrators.GetIntegratorConfig(Info.Id))
        Assert.Equal(-Info.Id, Integrators.GetIntegratorConfig("IC1").Id)
        Assert.Throws(Of Exception)(Function() Integrators.Insert(Nothing))
    End Sub
    ''' <summary>Runs Work as user ADM with the Minetra database switched on, as the programs do after they reach it.</summary>
    Private Sub OnMinetra(Work As Action(Of String))
        ' Sets the global user with initials ADM; the tests later find these initials in audit
        ' columns of the second database.
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Iniciales = "ADM"}
        ' Turns on the global flag that the DALs are expected to read before working against the
        ' second database.
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        ' Finally clears the flag and the user even when an assertion inside Work fails, so later
        ' tests do not inherit them.
        Try
            ' Work receives the connection string the fixture holds under that name.
            Work(Fixture.ConnectionString("Minetra"))
        Finally
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
            [GLOBAL].gUsuario = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fully filled notification with the given code. Its description contains an
    ''' apostrophe, which the tests expect to read back unchanged.
    ''' </summary>
    Private Shared Function NewNotification(Code As String) As CLS_Notificacion_Info
        Return New CLS_Notificacion_Info With {.NotificationCode = Code, .ProcessCode = "CLOSE", .Name = "Month closed", .Description = "Tells O'Neil", .SendingMethod = CLS_Notificacion_Info.eSendingMethod.SMS,
                                              .EmailTemplateName = "closed.html", .VariableId = 4, .Sender = "ops", .SendingRule = "always", .NumberFieldsToDisplay = 5, .TableFieldsdetails = "A,B", .GroupFieldDetails = "A"}
    End Function

    <Fact>
    Public Sub NotificationDefinitionsAreSavedInTheirBook()
        Dim Notifications As New CLS_Notificacion_DAL()
        Dim Info = NewNotification("N1")
        ' AttachResult and TableFields are not set by NewNotification, so this test sets them to
        ' check that they round-trip.
        Info.AttachResult = True
        Info.TableFields = "Total"
        Info.Id = Notifications.Insert(Info)
        Dim Saved = Notifications.GetEntityObject(Info.Id)
        Assert.Equal({"N1", "CLOSE", "Tells O'Neil", "closed.html", "ops", "always", "A,B", "A"}, {Saved.NotificationCode, Saved.ProcessCode, Saved.Description, Saved.EmailTemplateName, Saved.Sender, Saved.SendingRule, Saved.TableFieldsdetails, Saved.GroupFieldDetails})
        Assert.Equal(CLS_Notificacion_Info.eSendingMethod.SMS, Saved.SendingMethod)
        Assert.Equal({4, 5}, {Saved.VariableId, Saved.NumberFieldsToDisplay})
        Assert.True(Saved.AttachResult)
        Assert.Equal("Total", Saved.TableFields)
        Assert.Equal(Info.Id, Notifications.GetId("N1"))
        ' An unknown code gives 0, not Nothing.
        Assert.Equal(0, Notifications.GetId("N9"))
        Info.SendingMethod = CLS_Notificacion_Info.eSendingMethod.WhatsApp
        Assert.Equal(1, Notifications.Update(Info))
        ' GetEntityHeader maps a row of GetAllNotificacion back to an info object; the mapped row
        ' shows WhatsApp after the update.
        Assert.Equal(CLS_Notificacion_Info.eSendingMethod.WhatsApp, Notifications.GetEntityHeader(Notifications.GetAllNotificacion().Rows(0)).SendingMethod)

        ' Wraps the system connection in a transaction object that Insert and Update accept as an
        ' extra argument.
        Dim Transaction As New CLS_SqlCommandWithTransaction(Cnn)
        Dim Other = NewNotification("N2")
        Other.Id = Notifications.Insert(Other, Transaction)
        Other.Name = "Month reopened"
        Assert.Equal(1, Notifications.Update(Other, Transaction))
        Transaction.RollBackTransaction()
        ' After the rollback, N2 is unknown, so the insert inside the transaction was undone.
        Assert.Equal(0, Notifications.GetId("N2"))
        ' A new transaction object is needed after the rollback. Other still carries the name
        ' "Month reopened" set before the rolled-back Update, so the committed row has that name.
        Transaction = New CLS_SqlCommandWithTransaction(Cnn)
        Other.Id = Notifications.Insert(Other, Transaction)
        Transaction.CommitTransaction()
        Assert.Equal("Month reopened", Notifications.GetEntityObject(Other.Id).Name)
        Assert.Throws(Of Exception)(Function() Notifications.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub NotificationDefinitionsAreKeptInTheMinetraTables()
        Dim Notifications As New CLS_Notificacion_DAL()
        ' Before the flag is switched on, reading Id 1 through the second database's connection
        ' string is expected to give Nothing.
        Assert.Null(Notifications.GetEntityObject(1, Fixture.ConnectionString("Minetra")))
        OnMinetra(Sub(Minetra)
                      Dim Info = NewNotification("M1")
                      Info.AttachResult = True
                      Info.Id = Notifications.Insert(Info, Minetra)
                      Assert.True(Info.Id > 0)
                      Dim Saved = Notifications.GetEntityObject(Info.Id, Minetra)
                      Assert.Equal({"M1", "Tells O'Neil", "A,B"}, {Saved.NotificationCode, Saved.Description, Saved.TableFieldsdetails})
                      Assert.True(Saved.AttachResult)
                      Assert.Equal(Info.Id, Notifications.GetId("M1", Minetra))
                      Info.Name = "Closed"
                      Assert.Equal(1, Notifications.Update(Info, Minetra))
                      ' These tables use Spanish column names, such as Nombre here and
                      ' usuario_creacion below.
                      Assert.Equal(CObj("Closed"), Notifications.GetAllNotificacion(Minetra).Rows(0)("Nombre"))
                      ' The creation user column holds ADM, taken from the global user that
                      ' OnMinetra sets.
                      Assert.Equal(CObj("ADM"), SQLDisconectedSchema.ExecuteScalar("SELECT usuario_creacion FROM notificacion WHERE Id_Notificacion = " & Info.Id, Minetra))

                      ' Here the overloads take a plain SqlTransaction instead of the wrapper used
                      ' in the previous test.
                      Using Connection As New SqlConnection(Minetra)
                          Connection.Open()
                          Dim Transaction = Connection.BeginTransaction()
                          Dim Other = NewNotification("M2")
                          Other.Id = Notifications.Insert(Other, Transaction)
                          Other.Description = "Second"
                          Assert.Equal(1, Notifications.Update(Other, Transaction))
                          ' GetId on the same transaction sees the row inserted but not yet
                          ' committed.
                          Assert.Equal(Other.Id, Notifications.GetId("M2", Transaction))
                          Assert.True(Notifications.DeleteDbMinetra("M1", Transaction))
                          Assert.True(Notifications.Delete("M2", Transaction))
                          Transaction.Commit()
                      End Using
                      ' After the commit, M2 is gone, so Delete removes the row.
                      Assert.Equal(0, Notifications.GetId("M2", Minetra))
                      ' M1 still exists: estado_registro 0 joined with Accion 'D' gives "0D".
                      ' DeleteDbMinetra therefore marks the row instead of removing it.
                      Assert.Equal(CObj("0D"), SQLDisconectedSchema.ExecuteScalar("SELECT CAST(estado_registro AS VARCHAR) + Accion FROM notificacion WHERE Notificacion_Codigo = 'M1'", Minetra))
                  End Sub)
    End Sub

    <Fact>
    Public Sub ModuleProcessesAreSavedInTheirBookAndInTheMinetraTable()
        Dim Processes As New CLS_ProcesoModulo_DAL()
        Dim Info As New CLS_ProcesoModulo_Info With {.Code = "P-1", .Name = "Close", .Description = "Closes the month", .ModuleName = "Ledger"}
        Info.Id = Processes.Insert(Info)
        ' Each check reloads the process by Id; code, name and module must all round-trip.
        Assert.Equal({"P-1", "Close", "Ledger"}, {Processes.GetEntityObject(Info.Id).Code, Processes.GetEntityObject(Info.Id).Name, Processes.GetEntityObject(Info.Id).ModuleName})
        Assert.Equal(Info.Id, Processes.GetId("P-1"))
        Info.Name = "Close month"
        Assert.Equal(1, Processes.Update(Info))
        Assert.Equal("Close month", Processes.GetEntityObject(Info.Id).Name)
        ' A code of only a space matches no process and gives 0.
        Assert.Equal(0, Processes.GetId(" "))

        OnMinetra(Sub(Minetra)
                      ' On the second database, Insert returns the count of added rows (1), not
                      ' the new key, so the key is fetched with GetId.
                      Assert.Equal(1, Processes.Insert(New CLS_ProcesoModulo_Info With {.Code = "M-1", .Name = "Open", .ModuleName = "Ledger"}, Minetra))
                      Dim Id = Processes.GetId("M-1", Minetra)
                      Dim Saved = Processes.GetEntityObject(Id, Minetra)
                      Assert.Equal({"M-1", "Open"}, {Saved.Code, Saved.Name})
                      Saved.Description = "Opens the month"
                      Assert.Equal(1, Processes.Update(Saved, Minetra))
                      Assert.Equal(CObj("Opens the month"), Processes.GetProcesosModulo(Minetra).Rows(0)("DESCPRMO"))
                      ' After the update, USUAMOCO holds ADM and FECHMOPR is filled in.
                      Assert.Equal(CObj("ADM"), SQLDisconectedSchema.ExecuteScalar("SELECT USUAMOCO FROM TAE_PROMODU WHERE FECHMOPR IS NOT NULL AND Idprmo = " & Id, Minetra))
                      Using Connection As New SqlConnection(Minetra)
                          Connection.Open()
                          Dim Transaction = Connection.BeginTransaction()
                          Assert.Equal(1, Processes.Insert(New CLS_ProcesoModulo_Info With {.Code = "M-2", .Name = "Audit"}, Transaction))
                          ' The update inside the same transaction finds the new row through GetId
                          ' on that transaction and changes 1 row.
                          Assert.Equal(1, Processes.Update(New CLS_ProcesoModulo_Info With {.Id = Processes.GetId("M-2", Transaction), .Code = "M-2", .Name = "Audits"}, Transaction))
                          Transaction.Rollback()
                      End Using
                      ' The rollback removed M-2, so its code is unknown again.
                      Assert.Equal(0, Processes.GetId("M-2", Minetra))
                  End Sub)
    End Sub
    <Fact>
    Public Sub SatelliteProductsAreKeptLocallyAndInTheCorporateRegistryWithTheirSyncLog()
        ' Sets the global system name for this test; Finally clears it and the license serial so
        ' other tests start without them.
        [GLOBAL].CONFIG.DbSystem = "eBook"
        Try
            Dim Products As New CLS_ProductoSatelliteDAL()
            Dim Info As New CLS_ProductoSatelliteInfo With {.Name = "Scanner", .Version = "1.0", .Description = "Scans receipts", .URL = "http://localhost/s", .ExeFile = "scan.exe", .Icon = "scan.ico"}
            Info.Id = Products.Insert(Info)
            ' The same product is read by Id, by name and as the only entry of the full list.
            Assert.Equal({"1.0", "scan.exe", "scan.ico"}, {Products.GetEntityObject(Info.Id).Version, Products.GetEntityObjectByName("Scanner").ExeFile, Products.GetProductos().Single().Icon})
            Info.Version = "1.1"
            Info.Description = "Scans"
            Products.Update(Info)
            Info.Version = "1.2"
            Info.Description = "ignored"
            ' UpdateVersion changes only the version. The table afterwards shows "1.2|Scans", so
            ' the "ignored" description was not written.
            Products.UpdateVersion(Info)
            Assert.Equal(CObj("1.2|Scans"), Products.GetProductosAsTable().Rows.Cast(Of DataRow).Select(Function(r) r("Version") & "|" & r("Descripcion")).Single())
            Products.Delete(Info.Id)
            ' With no products left, GetProductos returns Nothing rather than an empty list.
            Assert.Null(Products.GetProductos())

            Info.License = "LIC-1"
            Info.ExpirationDate = New Date(2027, 3, 1, 15, 30, 0)
            ' The corporate registry starts empty, so the first insert gets key 1. Registering the
            ' same product and license again on the next line gets key 2 instead of being refused.
            Assert.Equal(1, Products.InsertInDbMinetra(Info, "P7", "LIC-1"))
            Assert.Equal(2, Products.InsertInDbMinetra(Info, "P7", "LIC-1"))
            Assert.Equal(1, Products.DeleteInDbMinetra(2))
            Dim Corporate = Products.GetEntityObjectRow(1)
            Assert.Equal({"P7", "LIC-1", "Scanner"}, {CStr(Corporate("ProyectoID")), CStr(Corporate("Licencia")), CStr(Corporate("Nombre"))})
            ' The expiration date keeps its time of day, not just the date.
            Assert.Equal(New Date(2027, 3, 1, 15, 30, 0), CDate(Corporate("FechaExpiracion")))
            ' A lookup by name and project finds nothing while the global license serial is unset.
            ' Once it is set to LIC-1, the same lookup after the update finds the row.
            Assert.Null(Products.GetEntityObjectByName("Scanner", "P7"))
            [GLOBAL].CONFIG.LicenseSerial = "LIC-1"
            ' Id 1 targets the registry row still left after deleting key 2.
            Info.Id = 1
            Info.Version = "2.0"
            Products.UpdateInDbMinetra(Info, "P7", "LIC-1")
            Assert.Equal("2.0", Products.GetEntityObjectByName("Scanner", "P7").Version)
            Assert.Equal(CObj("2.0"), Products.GetProductosTable().Rows(0)("Version"))
            Products.DeleteInDbMinetra(1)
            ' With the last registry row deleted, GetProductosTable returns Nothing rather than an
            ' empty table.
            Assert.Null(Products.GetProductosTable())

            ' SaveBitacora reads its values from the properties of an anonymous object and returns
            ' 1 added row.
            Assert.Equal(1, Products.SaveBitacora(New With {.FechaInstalacion = New Date(2026, 1, 2), .ProyectoID = "P7", .Licencia = "LIC-1", .SystemID = "S1", .Sistema = "Scanner", .Mensaje = "synced"}))
            ' The log columns take ProyectoID, Licencia, SystemID, Sistema and Mensaje in that
            ' order. The estado "Terminado" is not in the input, so SaveBitacora writes it itself.
            Assert.Equal(CObj("P7|LIC-1|S1|Scanner|synced|Terminado"), SQLDisconectedSchema.ExecuteScalar("SELECT compania_id + '|' + integracion_id + '|' + cliente_id + '|' + sistema + '|' + mensaje + '|' + estado FROM bitacora", Fixture.ConnectionString("Minetra")))
        Finally
            [GLOBAL].CONFIG.DbSystem = Nothing
            [GLOBAL].CONFIG.LicenseSerial = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a result header with fixed values plus one detail per string. Each detail holds the
    ''' key, the string in DetData0 and the string plus "!" in DetData19: "r1" gives "r1" and "r1!".
    ''' </summary>
    Private Shared Function NewResult(Key As String, ParamArray Details As String()) As CLS_ResultadoProceso_Info
        Dim Result As New CLS_ResultadoProceso_Info With {.ExecutionKey = Key, .ProcessCode = "CLOSE", .Caption = "Close", .Description = "Month closed", .Data0 = "a", .Data9 = "z",
                                                          .StartDate = New Date(2026, 12, 1, 8, 0, 0), .EndDate = New Date(2026, 12, 1, 9, 30, 0), .SuccessExecution = True, .ProjectId = 5}
        For Each Detail In Details
            Result.FieldsRelations.Add(New CLS_ResultadoProceso_Info.CLS_FieldRelation_Info With {.DetExecutionKey = Key, .DetData0 = Detail, .DetData19 = Detail & "!"})
        Next
        Return Result
    End Function

    <Fact>
    Public Sub ProcessResultsAreSavedWithTheirDetailRowsInTheirBook()
        Dim Results As New CLS_ResultadoProceso_DAL()
        Dim Info = NewResult("E1", "r1", "r2")
        Info.Id = Results.Insert(Info)
        Dim Saved = Results.GetEntityObject(Info.Id)
        Assert.Equal({"E1", "CLOSE", "Close", "a", "z"}, {Saved.ExecutionKey, Saved.ProcessCode, Saved.Caption, Saved.Data0, Saved.Data9})
        Assert.Equal({New Date(2026, 12, 1, 8, 0, 0), New Date(2026, 12, 1, 9, 30, 0)}, {Saved.StartDate, Saved.EndDate})
        Assert.True(Saved.SuccessExecution)
        Assert.Equal(5, Saved.ProjectId)
        Info.Caption = "Closed"
        ' Drops the r1 detail before updating. The reload shows only r2 remains, so Update
        ' rewrites the detail rows from the list.
        Info.FieldsRelations.RemoveAt(0)
        Assert.Equal(1, Results.Update(Info))
        Assert.Equal(CObj("Closed"), Results.GetProcessResult("E1").Rows(0)("Caption"))
        Dim Detail = Results.GetProcessResultAndDetails("E1", 0).Single().FieldsRelations.Single()
        Assert.Equal({"r2", "r2!"}, {Detail.DetData0, Detail.DetData19})
        ' An unknown execution key gives Nothing, not an empty table.
        Assert.Null(Results.GetProcessResult("E9"))
    End Sub

    <Fact>
    Public Sub ProcessResultsAreKeptInTheMinetraTables()
        Dim Results As New CLS_ResultadoProceso_DAL()
        OnMinetra(Sub(Minetra)
                      Dim Info = NewResult("E2", "d1", "d2", "d3")
                      Info.Id = Results.Insert(Info, Minetra)
                      Assert.True(Info.Id > 0)
                      Assert.Equal("Month closed", Results.GetEntityObject(Info.Id, Minetra).Description)
                      ' With 2 as the second argument, two of the three details come back, each
                      ' carrying the execution key.
                      Dim Full = Results.GetProcessResultAndDetails("E2", 2, Minetra).Single()
                      Assert.Equal(Info.Id, Full.Id)
                      Assert.Equal(2, Full.FieldsRelations.Count)
                      Assert.Equal("E2", Full.FieldsRelations(0).DetExecutionKey)
                      Info.Caption = "Reopened"
                      Info.SuccessExecution = False
                      Assert.Equal(1, Results.Update(Info, Minetra))
                      Assert.Equal(CObj("Reopened"), Results.GetProcessResult("E2", Minetra).Rows(0)("Caption"))
                      ' The third argument filters by project: project 5 (set by NewResult) finds
                      ' the row, and project 6 on the next line gives Nothing. SuccessExecution
                      ' comes back as a boxed Boolean.
                      Assert.Equal(CObj(False), Results.GetProcessResult("E2", 5, Minetra).Rows(0)("SuccessExecution"))
                      Assert.Null(Results.GetProcessResult("E2", 6, Minetra))
                      ' The detail rows record the global user ADM in their Ownership column.
                      Assert.Equal(CObj("ADM"), SQLDisconectedSchema.ExecuteScalar("SELECT MAX(Ownership) FROM MINETRA_ResultadoProcesosDet WHERE ProcessId = " & Info.Id, Minetra))
                  End Sub)
    End Sub
    ''' <summary>
    ''' Inserts a step named "Step " plus the key, with the given cycle, order and digitize flag,
    ''' and returns its new id.
    ''' </summary>
    Private Shared Function NewStep(Cycle As Integer, Key As String, Order As Integer, Digitizes As Boolean) As Integer
        Return New CLS_PasosFlujoDeTrabajoDAL().Insert(New CLS_PasosFlujoDeTrabajoInfo With {.IdCiclo = Cycle, .ClavePaso = Key, .Nombre = "Step " & Key, .OrdenDelPaso = Order, .DigitalizaParaFirmar = Digitizes})
    End Function

    <Fact>
    Public Sub WorkflowStepsAreSavedReadAndDeleted()
        Dim Steps As New CLS_PasosFlujoDeTrabajoDAL()
        Dim Info As New CLS_PasosFlujoDeTrabajoInfo With {.IdCiclo = 70, .ClavePaso = "S1", .Nombre = "Review", .Descripcion = "Reviews", .OrdenDelPaso = 1, .PermiteImportarDocto = True, .DigitalizaParaFirmar = True, .ReglasPaso = "none"}
        Info.Id = Steps.Insert(Info)
        Dim Saved = Steps.GetEntityObject(Info.Id)
        Assert.Equal({"S1", "Review", "Reviews", "none"}, {Saved.ClavePaso, Saved.Nombre, Saved.Descripcion, Saved.ReglasPaso})
        Assert.Equal({70, 1}, {Saved.IdCiclo, Saved.OrdenDelPaso})
        Assert.True(Saved.PermiteImportarDocto And Saved.DigitalizaParaFirmar)
        ' GetEntityObject_dt returns the step as a table and GetEntityObject_dr maps one row back
        ' to an object; both flags survive that mapping.
        Dim FromRow = Steps.GetEntityObject_dr(Steps.GetEntityObject_dt(Info.Id).Rows(0))
        Assert.Equal("S1", FromRow.ClavePaso)
        Assert.True(FromRow.PermiteImportarDocto And FromRow.DigitalizaParaFirmar)
        Info.Nombre = "Double review"
        Info.DigitalizaParaFirmar = False
        Assert.Equal(1, Steps.Update(Info))
        ' GetEntityObjectByNumDoc is given the step id here and returns the renamed step.
        Assert.Equal("Double review", Steps.GetEntityObjectByNumDoc(Info.Id).Nombre)
        ' Finds step order 1 within cycle 70, which now has the digitize flag cleared.
        Assert.False(Steps.GetEntityObjectByOrdenPaso(1, 70).DigitalizaParaFirmar)
        Assert.Contains(Steps.GetEntityObject_dt().Rows.Cast(Of DataRow), Function(r) CInt(r("Id")) = Info.Id)
        ' Without an argument, GetEntityObject returns some stored step with a nonzero id.
        Assert.NotEqual(0, Steps.GetEntityObject().Id)
        Steps.Delete(Info.Id)
        ' After Delete, the table form returns Nothing, while the object form on the next line
        ' returns an empty object with Id 0.
        Assert.Null(Steps.GetEntityObject_dt(Info.Id))
        Assert.Equal(0, Steps.GetEntityObject(Info.Id).Id)
        Assert.Throws(Of Exception)(Function() Steps.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub WorkflowStepsAreListedByCycleCourseAndTheme()
        ' Seeds theme T-ETH of training type INT and a course tied to the newest theme through
        ' MAX(Id). The course is linked to cycle 71 only, so cycle 72 has no course.
        Run("INSERT INTO iTemas (Clave, ClaveTipoDeCapacitacion) VALUES ('T-ETH', 'INT'); INSERT INTO iCursos (Nombre, TemaId) SELECT 'Ethics', MAX(Id) FROM iTemas;" &
            "INSERT INTO iCursosxCiclosEscolares (CicloId, CursoId) SELECT 71, MAX(Id) FROM iCursos")
        ' B gets order 1 and A order 2 in cycle 71; C is alone in cycle 72.
        Dim First = NewStep(71, "B", 1, False)
        Dim Second = NewStep(71, "A", 2, False)
        NewStep(72, "C", 1, False)
        Dim Steps As New CLS_PasosFlujoDeTrabajoDAL()
        ' The help table is expected to list A before B, although B was inserted first and has
        ' order 1.
        Assert.Equal({"A", "B"}, Steps.GetSimpleHelpTable(71).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClavePaso"))).ToArray())
        Dim ByTheme = Steps.GetFilterSimpleHelpTable(71)
        ' The theme-filtered table returns B's id and then A's, and each row carries the theme key
        ' and training type of the course linked to the cycle.
        Assert.Equal({First, Second}, ByTheme.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Id"))).ToArray())
        Assert.Equal({"T-ETH", "INT"}, {CStr(ByTheme.Rows(0)("Tema")), CStr(ByTheme.Rows(0)("TipoCapacitacion"))})
        Assert.Equal(CObj("A"), Steps.GetFilterByID(71, Second).Rows.Cast(Of DataRow).Single()("ClavePaso"))
        ' Cycle 72 has steps but no course, so the filtered table is empty rather than Nothing.
        Assert.Equal(0, Steps.GetFilterSimpleHelpTable(72).Rows.Count)
        ' Finds the step of cycle 71 whose order matches the group's PasoFlujoTrabajo, here order
        ' 2, which is A. Nothing on the next line gives Nothing.
        Assert.Equal(CObj(Second), Steps.GetOrdenPasoById(New CLS_GruposFirmantesInfo With {.CicloId = 71, .PasoFlujoTrabajo = 2}).Rows(0)("Id"))
        Assert.Null(Steps.GetOrdenPasoById(Nothing))
    End Sub

    <Fact>
    Public Sub SigningPermissionsFollowTheUsersGroupsAndSteps()
        ' The order-1 step digitizes for signing and the order-2 step does not.
        Dim Scanning = NewStep(73, "1", 1, True)
        Dim Signing = NewStep(73, "2", 2, False)
        ' Adds a signer group whose ClavePaso holds the step id and whose PasoFlujoTrabajo holds
        ' the step order, returning the group's identity.
        Dim Group = Function(StepId As Integer, Order As Integer) CInt(SQLDisconectedSchema.ExecuteScalar(String.Format("INSERT INTO iGruposxDocumentar (ClavePaso, PasoFlujoTrabajo) VALUES ({0}, {1}); SELECT SCOPE_IDENTITY()", StepId, Order), Cnn))
        Dim Scanners = Group(Scanning, 1)
        Dim Signers = Group(Signing, 2)
        ' Adds member M1 with initials AN in cycle 73 and links it only to the scanning group.
        ' IDENTITY_INSERT must be ON to give the link an explicit Id and OFF again afterwards,
        ' because SQL Server allows it on one table per session. Finally, document 500 is tied to
        ' the scanning group in cycle 73.
        Run("INSERT INTO iCatalogoDeIntegrantes (Clave, Nombre, Iniciales, IdCiclo) VALUES ('M1', 'Ana', 'AN', 73); SET IDENTITY_INSERT iCatalogoDeIntegrantesxGrupoxDocumentar ON;" &
            String.Format("INSERT INTO iCatalogoDeIntegrantesxGrupoxDocumentar (Id, IdGrupo, ClaveIntegrante) VALUES ({0}, {1}, 'M1'); SET IDENTITY_INSERT iCatalogoDeIntegrantesxGrupoxDocumentar OFF;", Scanning, Scanners) &
            String.Format("INSERT INTO tblDataGrupoDeFirmantexDocumentoDeTrabajo (iDocumentosdeTrabajo, iGruposxDocumentar, iCiclosEscolares) VALUES (500, {0}, 73)", Scanners))
        Dim Steps As New CLS_PasosFlujoDeTrabajoDAL()
        ' Both steps of cycle 73 come back for AN, even though AN belongs only to the scanning
        ' group.
        Assert.Equal({"1", "2"}, Steps.GetWorkFlowStep("AN", 73).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClavePaso"))).ToArray())
        ' Initials that match no member, here containing an apostrophe, give Nothing.
        Assert.Null(Steps.GetWorkFlowStep("O'B", 73))
        ' AN's one group row carries step order 1 and the member's name.
        Dim Groups = Steps.GetGruposUsuario("AN", 73).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"1", "Ana"}, {CStr(Groups("PasoFlujoTrabajo")), CStr(Groups("Nombre"))})
        ' Both the digitizer and digital-signature checks follow the step behind each group: true
        ' for the scanning group, false for the signing group.
        Assert.True(Steps.GetDigitalizadorActive(73, Scanners))
        Assert.False(Steps.GetDigitalizadorActive(73, Signers))
        Assert.True(Steps.GetPermisoFirmaDigit(73, Scanners))
        Assert.False(Steps.GetPermisoFirmaDigit(73, Signers))
        ' The check holds only for a document tied to the group: 500 passes and 501 fails.
        Assert.True(Steps.ValidateDigitGruposUsuario(73, Scanners, 500))
        Assert.False(Steps.ValidateDigitGruposUsuario(73, Scanners, 501))
    End Sub
End Class
