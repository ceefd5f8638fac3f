''' <summary>eBOOK reports, subsets, workspaces, virtual books and their settings, files and imports.</summary>
<Collection("server")>
Public Class ReportTests
    ''' <summary>
    ''' The constructor's fixture parameter is not kept, so every raw SQL setup and check in this
    ''' class goes through this global system connection string instead.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' Builds a report whose description holds apostrophes, so every save path must handle quotes.
    ''' Its procedure name follows the report name, so "Sales" gives "usp_RPT_Sales".
    ''' </summary>
    Private Function NewReport(Name As String) As CLS_ReportInfo
        Return New CLS_ReportInfo With {.Name = Name, .Description = "O'Brien's sales", .ReportType = CLS_ReportInfo.eReportType.Jasper, .Configuration = "cfg",
                                        .SQLStatement = "SELECT 1 AS One", .BookWorkSpaceId = 3, .StoredProcedure = "usp_RPT_" & Name, .GenerateXls = True, .IdMailHelp = 4, .ReporteX = True}
    End Function

    <Fact>
    Public Sub ReportDefinitionsAreSavedSearchedAndDeactivated()
        Dim Reports As New CLS_BaseConf_ReportesDAL()
        Dim Id = Reports.Insert(NewReport("Sales"))
        Dim Report = Reports.GetReport(Id)
        Assert.Equal({"Sales", "O'Brien's sales", "cfg", "SELECT 1 AS One"}, {Report.Name, Report.Description, Report.Configuration, Report.SQLStatement})
        Assert.Equal({3, 4}, {Report.BookWorkSpaceId, Report.IdMailHelp})
        Assert.True(Report.IsActive AndAlso Report.GenerateXls AndAlso Not Report.GenerateXml)
        Assert.Equal(CLS_ReportInfo.eReportType.Jasper, Report.ReportType)

        Report.Description = "Monthly sales"
        ' Update returns the id of the report it saved.
        Assert.Equal(Id, Reports.Update(Report))
        Assert.Equal("Monthly sales", Reports.GetReport("Sales").Description)
        ' A partial name, "Sal", is enough to match when it is combined with the workspace id.
        Assert.Equal(Id, Reports.FindBy(New CLS_ReportInfo With {.Name = "Sal", .BookWorkSpaceId = 3}).Single().Id)
        Assert.Equal("Sales", Reports.SimpleHelpFindBy(New CLS_ReportInfo With {.Id = Id}).Single().Name)
        Assert.Equal(Id, Reports.GetId("Sales"))
        ' GetId returns -1, not an exception, for a name that does not exist.
        Assert.Equal(-1, Reports.GetId("Nobody"))
        Assert.True(Reports.HasQuestion(Id))

        ' DeleteLogic only marks the report inactive. GetReport still loads it, but FindBy no
        ' longer returns it.
        Reports.DeleteLogic(Id)
        Assert.False(Reports.GetReport(Id).IsActive)
        Assert.Empty(Reports.FindBy(New CLS_ReportInfo With {.Id = Id}))
        ' Delete removes the row, after which GetReport returns Nothing.
        Reports.Delete(Id)
        Assert.Null(Reports.GetReport(Id))
        Assert.Throws(Of Exception)(Function() Reports.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub ValidatedReportsGetTheirProcedureAndLoseTheirDependents()
        Dim Reports As New CLS_Conf_ReportesDAL()
        Dim Id = Reports.Insert(NewReport("Stock"))
        ' This DAL validates before saving: a second report with the same name, or a blank name,
        ' throws.
        Assert.Throws(Of Exception)(Function() Reports.Insert(NewReport("Stock")))
        Assert.Throws(Of Exception)(Function() Reports.Insert(New CLS_ReportInfo With {.Name = " "}))
        Assert.Equal(Id, Reports.FindBy(New CLS_ReportInfo With {.Name = "Sto", .Description = "O'Brien", .ReporteX = True}).Single().Id)
        Assert.Equal("Stock", Reports.SimpleHelp_findBy(New CLS_ReportInfo With {.Description = "O'Brien's", .Name = "Stock", .ReporteX = True}).Single().Name)
        Assert.Contains(Reports.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("ID")) = Id)

        ' Adds two questions, Since and Store, for the report. The generated procedure gets its
        ' parameters from these questions.
        SQLDisconectedSchema.ExecuteNonQuery(String.Format("INSERT INTO TRP_REPORTS_QUESTIONS (REPORT_ID, FIELD_NAME, FIELD_TYPE, FIELD_TABLE) VALUES ({0}, 'Since', 'date', ''), ({0}, 'Store', 'DropList', 'Stores')", Id), Cnn)
        Dim Report = Reports.GetReport(Id)
        Report.SQLStatement = "SELECT @Store AS Store, @Since AS Since"
        ' UpdateBaseStoredProcedure upper-cases the name into the procedure, so "Stock" becomes
        ' "usp_RPT_STOCK". This replaces the "usp_RPT_Stock" that NewReport set.
        Assert.True(Reports.UpdateBaseStoredProcedure(Report))
        Assert.Equal("usp_RPT_STOCK", Report.StoredProcedure)
        ' The procedure is called with only @Store, and Since comes back as NULL, so an omitted
        ' parameter defaults to NULL.
        Dim Row = SQLDisconectedSchema.ExecuteDatatable("EXEC usp_RPT_STOCK @Store = 'North'", Cnn).Rows(0)
        Assert.Equal({CObj("North"), DBNull.Value}, {Row("Store"), Row("Since")})
        ' A second call with new SQL replaces the existing procedure instead of failing.
        Report.SQLStatement = "SELECT @Store + '!' AS Store"
        Assert.True(Reports.UpdateBaseStoredProcedure(Report))
        Assert.Equal(CObj("North!"), SQLDisconectedSchema.ExecuteScalar("EXEC usp_RPT_STOCK @Store = 'North'", Cnn))

        ' gUsuario is global state shared by all tests. CreateStoredProcedure appends its
        ' Iniciales, so "Stock" gives "usp_RPT_STOCK_ADM".
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "adm", .Iniciales = "ADM"}
        Assert.Equal("usp_RPT_STOCK_ADM", Reports.CreateStoredProcedure("Stock", "SELECT 7 AS Seven"))
        Assert.Equal(CObj(7), SQLDisconectedSchema.ExecuteScalar("EXEC usp_RPT_STOCK_ADM", Cnn))

        ' With every filter Nothing, three tables come back, and the third holds exactly one row
        ' for this report.
        Dim Relationships = Reports.LoadRelationships(Nothing, Nothing, Nothing, Nothing)
        Assert.Equal(3, Relationships.Tables.Count)
        Assert.Equal(1, Relationships.Tables(2).Select("REPORT_ID = " & Id).Length)

        ' CleanReportFileAttach returns how many attachment rows it removed for the report: one
        ' here.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO FileAttach (FileName, ProgramSec, IdSec) VALUES ('stock.jrxml', 'REPORTES', " & Id & ")", Cnn)
        Assert.Equal(1, Reports.CleanReportFileAttach(Id))
        ' ClearQuestions returns the number of question rows deleted, so the two rows added above
        ' give 2, and a repeat gives 0.
        Assert.Equal(2, Reports.ClearQuestions(Report))
        Assert.Equal(0, Reports.ClearQuestions(Report))
    End Sub

    <Fact>
    Public Sub OldStackReportsKeepLongTextAndTheirQuestions()
        ' Cadena is 4500 characters long, and the round trip below checks that the whole text
        ' comes back.
        Dim Report As New CLS_CONF_REPORTES With {.Nombre = "Old stock", .Cadena = New String("c"c, 4500), .SentenciaSql = "SELECT 'x'", .Tablero = 2, .StoredProc = "usp_RPT_OLD", .GenerateXLS = True}
        Dim Id = Report.Insert()
        Dim Loaded As New CLS_CONF_REPORTES(Id)
        ' A newly inserted record loads with Estatus "ACTIVO".
        Assert.Equal({"Old stock", "SELECT 'x'", "usp_RPT_OLD", "ACTIVO"}, {Loaded.Nombre, Loaded.SentenciaSql, Loaded.StoredProc, Loaded.Estatus})
        Assert.Equal(4500, Loaded.Cadena.Length)
        Assert.True(Loaded.GenerateXLS)
        Assert.Equal(Id, CLS_CONF_REPORTES.GetId("Old stock"))

        Loaded.Tablero = 5
        Loaded.Update()
        ' "ld sto" matches "Old stock", so FindBy searches for text inside the name, not only at
        ' its start.
        Assert.Equal(Id, CLS_CONF_REPORTES.FindBy(New CLS_CONF_REPORTES With {.Nombre = "ld sto", .Tablero = 5}).Single().Id)
        Assert.Equal("Old stock", CLS_CONF_REPORTES.SimpleHelp_findBy(New CLS_CONF_REPORTES With {.StoredProc = "OLD"}).Single().Nombre)

        ' HasQuestion stays False until a question-type row for the report and a question row
        ' under it both exist. It remains True when a second question is added.
        Assert.False(Loaded.HasQuestion())
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO TIPOP_TIPO_PREGUNTAS (TIPOP_REPORTE) VALUES (" & Id & "); INSERT INTO PREG_PREGUNTAS (Preg_TipoPreg_Id) VALUES (SCOPE_IDENTITY())", Cnn)
        Assert.True(Loaded.HasQuestion())
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO PREG_PREGUNTAS (Preg_TipoPreg_Id) SELECT TIPOP_ID FROM TIPOP_TIPO_PREGUNTAS WHERE TIPOP_REPORTE = " & Id, Cnn)
        Assert.True(Loaded.HasQuestion())

        Loaded.DeleteLogic()
        ' Loading by Id after DeleteLogic yields Id 0, so this constructor reads only active rows.
        Assert.Equal(0, New CLS_CONF_REPORTES(Id).Id)
        Loaded.Delete()
        ' After Delete, even a search for the INACTIVO status returns Nothing rather than an empty
        ' list.
        Assert.Null(CLS_CONF_REPORTES.FindBy(New CLS_CONF_REPORTES With {.Id = Id, .Estatus = "INACTIVO"}))
    End Sub

    <Fact>
    Public Sub ReportQuestionsAreSavedFoundAndDeleted()
        Dim Questions As New CLS_ReportQuestionDAL()
        Dim Id = Questions.Insert(New CLS_ReportQuestionInfo With {.ReportId = 41, .FilterName = "Store", .FieldName = "Store's label", .FieldType = "DROPLIST",
                                                                   .FieldTable = "Stores", .DefaultValue = "North", .HelpId = 2, .Obligatorio = True})
        Dim Question = Questions.FindBy(New CLS_ReportQuestionInfo With {.ReportId = 41}).Single()
        Assert.Equal({"Store", "Store's label", "DROPLIST", "Stores", "North"}, {Question.FilterName, Question.FieldName, Question.FieldType, Question.FieldTable, Question.DefaultValue})
        Assert.Equal({41, 2, Id}, {Question.ReportId, Question.HelpId, Question.Id})
        Assert.True(Question.Obligatorio)
        ' Parts of several fields, label, filter name and default value, can be combined, and all
        ' of them must match.
        Assert.Equal(Id, Questions.FindBy(New CLS_ReportQuestionInfo With {.FieldName = "Store's", .FilterName = "Sto", .DefaultValue = "Nor"}).Single().Id)
        ' Unlike the older report class, this FindBy returns an empty collection when nothing
        ' matches.
        Assert.Empty(Questions.FindBy(New CLS_ReportQuestionInfo With {.FilterName = "Warehouse"}))

        Question.DefaultValue = "South"
        Question.AyudaMultiple = True
        Questions.Update(Question)
        Assert.Equal("South", Questions.GetVariable(Question.Id).DefaultValue)
        ' After the update that sets AyudaMultiple, the question is absent from the simple help
        ' table, which is keyed by PROMPT_INDEX.
        Assert.DoesNotContain(Questions.GetSimpleHelpQuestionTable().Rows.Cast(Of DataRow), Function(r) CInt(r("PROMPT_INDEX")) = Question.Id)
        Questions.Delete(Question.Id)
        ' GetVariable throws for a deleted id instead of returning Nothing.
        Assert.Throws(Of Exception)(Function() Questions.GetVariable(Question.Id))
        Assert.Throws(Of Exception)(Function() Questions.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub SubsetsKeepTheirProcessesInTheirInternalBook()
        Dim Subsets As New LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_Subset()
        ' The subset is saved together with one process whose parameters are "all".
        Dim Subset As New CLS_SubsetInfo With {.Code = "SS1", .Title = "Late invoices", .SourceId = 7, .FilterId = 3, .AllowNew = True, .GenerateFile = 1,
                                               .Processes = New List(Of CLS_SubsetProcessInfo) From {New CLS_SubsetProcessInfo With {.ProcessName = "Mail", .FullPath = "C:\p\mail.exe", .Parameters = "all", .Visible = True}}}
        Dim Id = Subsets.Insert(Subset)
        Dim Loaded = Subsets.GetSubSetConfiguration("SS1")
        Assert.Equal({Id, 7, 3, 1}, {Loaded.Id, Loaded.SourceId, Loaded.FilterId, Loaded.GenerateFile})
        ' AllowEdit was never set, so it loads as False.
        Assert.True(Loaded.AllowNew AndAlso Not Loaded.AllowEdit)
        ' Process parameters come back upper-cased: "all" is stored as "ALL".
        Assert.Equal({"Mail", "ALL"}, {Loaded.Processes.Single().ProcessName, Loaded.Processes.Single().Parameters})

        Loaded.Title = "Very late invoices"
        Loaded.Processes.Add(New CLS_SubsetProcessInfo With {.ProcessName = "Print"})
        ' Update also saves processes added to the list, so the reload finds two.
        ' GetSubSetConfiguration accepts either the code or the id.
        Subsets.Update(Loaded)
        Loaded = Subsets.GetSubSetConfiguration(Id)
        Assert.Equal("Very late invoices", Loaded.Title)
        Assert.Equal(2, Loaded.Processes.Count)
        Assert.Equal(Id, Subsets.FindBy(New CLS_SubsetInfo With {.EmailTemplate = 0, .Code = "SS1"}).Single().Id)
        Assert.Contains(Subsets.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("Id_Subset")) = Id)
        ' The subset is given a book id and Par_Fte_Libro_Det = 1 before the check. After that,
        ' the library-update help table lists it under Id_Libro.
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE iSubSet SET Id_Libro = Id_Subset, Par_Fte_Libro_Det = 1 WHERE Id_Subset = " & Id, Cnn)
        Assert.Contains(Subsets.GetSimpleHelpTableActualizarProyectobyBiblioteca().Rows.Cast(Of DataRow), Function(r) CInt(r("Id_Libro")) = Id)

        ' Removes the process with the lowest id, Mail, which leaves only Print.
        Subsets.DeleteProcess(CInt(SQLDisconectedSchema.ExecuteScalar("SELECT MIN(Id_Subset_Proceso) FROM iSubSet_Det WHERE Id_Subset = " & Id, Cnn)))
        Assert.Equal("Print", Subsets.GetSubsetProcessList(Id).Single().ProcessName)
        Subsets.Delete(Id)
        ' Delete is a soft delete: the row stays, with Erased set to 1.
        Assert.Equal(CObj(1), SQLDisconectedSchema.ExecuteScalar("SELECT Erased FROM iSubSet WHERE Id_Subset = " & Id, Cnn))
        ' An unknown id returns Nothing.
        Assert.Null(Subsets.GetSubSetConfiguration(-1))
    End Sub

    <Fact>
    Public Sub SavedWorkspacesSplitTheirTextAndComeBack()
        ' Chain is 2500 characters long and must load back at that full length.
        Dim Workspace As New CLS_SessWorkSpace With {.WsReport_Id = 9, .User_Ini = "ADM", .Chain = New String("a"c, 2500), .SqlStatement = "SELECT 'x' FROM T", .Filter_Selection = "Store = 'N'"}
        Dim Id = Workspace.Insert()
        Dim Loaded As New CLS_SessWorkSpace(Id)
        Assert.Equal({"ADM", "SELECT 'x' FROM T", "Store = 'N'"}, {Loaded.User_Ini, Loaded.SqlStatement, Loaded.Filter_Selection})
        Assert.Equal(2500, Loaded.Chain.Length)

        Loaded.Aditional_Info1 = "kept"
        ' Update returns the number of rows it changed: one.
        Assert.Equal(1, Loaded.Update())
        Assert.Equal(Id, CLS_SessWorkSpace.FindBy(New CLS_SessWorkSpace With {.User_Ini = "ADM", .Aditional_Info1 = "kept"}).Single().Id)
        ' A search object with nothing set matches every workspace, this one included.
        Assert.Contains(CLS_SessWorkSpace.FindBy(New CLS_SessWorkSpace), Function(w) w.Id = Id)
        ' 2000 characters are followed by a space, so the space falls at position 2001. The round
        ' trip must keep it exactly where it was.
        Dim Spaced As New CLS_SessWorkSpace With {.SqlStatement = New String("x"c, 2000) & " FROM T"}
        Assert.Equal(Spaced.SqlStatement, New CLS_SessWorkSpace(Spaced.Insert()).SqlStatement)
        ' Loading an id that does not exist throws.
        Assert.Throws(Of Exception)(Function() New CLS_SessWorkSpace(-1))
    End Sub

    <Fact>
    Public Sub ImportFilesAreCheckedBeforeTheyAreRead()
        ' Stores.xls is read from the test data folder three levels above the build output.
        Dim Workbook = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "Stores.xls"))
        Dim NotAWorkbook = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        ' The .xls file holds plain comma text. Because it fails below, the check reads more than
        ' the extension. The bare .dbf name passes and the .csv name fails.
        File.WriteAllText(NotAWorkbook, "Code,Name")
        Assert.True(CLS_EXCEL_SUPPORT_DATA.isValidExcelOrDbfFile(Workbook))
        Assert.False(CLS_EXCEL_SUPPORT_DATA.isValidExcelOrDbfFile(NotAWorkbook))
        Assert.True(CLS_EXCEL_SUPPORT_DATA.isValidExcelOrDbfFile("stores.dbf"))
        Assert.False(CLS_EXCEL_SUPPORT_DATA.isValidExcelOrDbfFile("stores.csv"))

        Dim Length As Long
        ' The file length comes back through the ByRef argument, and that argument is only
        ' compared when the file exists.
        Assert.True(CLS_EXCEL_SUPPORT_DATA.ValidaArchivoExista(Workbook, Length))
        Assert.Equal(New FileInfo(Workbook).Length, Length)
        Assert.False(CLS_EXCEL_SUPPORT_DATA.ValidaArchivoExista(NotAWorkbook & ".gone", Length))
        ' sqlEscape doubles every single quote.
        Assert.Equal("O''Brien''s", CLS_EXCEL_SUPPORT_DATA.sqlEscape("O'Brien's"))
    End Sub

    <Fact>
    Public Sub WorkspaceDetailRowsGoToTheTableAfuserNames()
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "adm", .Iniciales = "ADM"}
        ' The table name and the internal book id are fixed. The id is the tBOOK row named
        ' 'WSMaxDetail_Sist'.
        Assert.Equal("iWSMaxDetail", CLS_WSMAXDETAIL.getEncTableName())
        Assert.Equal(CInt(SQLDisconectedSchema.ExecuteScalar("SELECT Id FROM tBOOK WHERE Nombre = 'WSMaxDetail_Sist'", Cnn)), CLS_WSMAXDETAIL.getInternalBookId())
        Dim Detail As New CLS_WSMAXDETAIL With {.WS_Id = 77, .DetailBookId = 5, .DetailViewId = 6, .NumDocColumn = "Folio"}
        ' insert returns the new id, which is written back so it can be compared after the reload.
        Detail.Id = Detail.insert()
        ' The constructor argument is the workspace id, 77, not the record id.
        Dim Loaded As New CLS_WSMAXDETAIL(77)
        Assert.Equal({Detail.Id, 5, 6}, {Loaded.Id, Loaded.DetailBookId, Loaded.DetailViewId})
        Assert.Equal("Folio", Loaded.NumDocColumn)

        Loaded.NumDocColumn = "Doc's number"
        Loaded.DetailViewId = 8
        Assert.Equal(1, Loaded.update())
        Dim Row = CLS_WSMAXDETAIL.getWSMaxDetailEnc(77).Rows(0)
        ' The apostrophe survives the update, and UserU records the Iniciales of the global user.
        Assert.Equal({CObj("Doc's number"), CObj(8), CObj("ADM")}, {Row("NumDocColumn"), Row("DetailViewId"), Row("UserU")})
    End Sub

    <Fact>
    Public Sub WorkspaceTablesAreBuiltFromTheirSql()
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "adm", .Iniciales = "ADM"}
        ' Creates a source table with two rows, plus a book row with Estado 3 and a repository
        ' row, both keyed by WS_SALES.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE WsSales (Store VARCHAR(10), Total INT); INSERT INTO WsSales VALUES ('n', 10), ('s', 20);" &
                                             "INSERT INTO tBOOKM (TableName, Nombre, Estado) VALUES ('WS_SALES', 'Sales', 3); INSERT INTO tREPM (MaxIndexFolder) VALUES ('WS_SALES')", Cnn)
        Try
            ' BuildTable builds WS_SALES from the query and adds an Id column. Only ('s', 20)
            ' passes Total > 15, so it gets Id 1.
            CLS_WorkSpace.BuildTable("select Store, Total from WsSales where Total > 15", "WS_SALES")
            Dim Built = SQLDisconectedSchema.ExecuteDatatable("SELECT Id, Store, Total FROM WS_SALES", Cnn)
            Assert.Equal({CObj(1), CObj("s"), CObj(20)}, Built.Rows.Cast(Of DataRow).Single().ItemArray)
            ' Available workspaces are listed as TableName followed by " - " and Nombre.
            Assert.Contains(CLS_WorkSpace.GetWorkSpacesAvailable().Rows.Cast(Of DataRow), Function(r) r("NWorkSpace").ToString = "WS_SALES - Sales")

            ' ReBuildTable replaces the contents, so both source rows are now present. It sets
            ' Estado to 1 and MaxIndexUser to the user's Iniciales.
            CLS_WorkSpace.ReBuildTable("select Store from WsSales", "WS_SALES")
            Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM WS_SALES", Cnn))
            Assert.Equal(CObj(1), SQLDisconectedSchema.ExecuteScalar("SELECT Estado FROM tBOOKM WHERE TableName = 'WS_SALES'", Cnn))
            Assert.Equal(CObj("ADM"), SQLDisconectedSchema.ExecuteScalar("SELECT MaxIndexUser FROM tREPM WHERE MaxIndexFolder = 'WS_SALES'", Cnn))
            ' After the rebuild, which sets Estado to 1, the available list is empty.
            Assert.Empty(CLS_WorkSpace.GetWorkSpacesAvailable().Rows)
            ' Once the internal book points its MaxIndFolder at WS_SALES, the simple help table
            ' has one row.
            SQLDisconectedSchema.ExecuteNonQuery("UPDATE tBOOK SET MaxIndFolder = 'WS_SALES' WHERE Nombre = 'WSMaxDetail_Sist'", Cnn)
            Assert.Equal(1, CLS_WorkSpace.GetSimpleHelpTable().Rows.Count)
        Finally
            ' Both test tables are dropped even when an assertion fails.
            SQLDisconectedSchema.ExecuteNonQuery("DROP TABLE WsSales; DROP TABLE WS_SALES", Cnn)
        End Try
    End Sub

    <Fact>
    Public Sub VirtualBookSourcesAreKeptPerBook()
        ' The password holds an apostrophe, and the port is numeric.
        Dim Source As New CLS_Conf_TransfVirtual With {.UCve_bloq = 31, .UServidor = "127.0.0.2", .UUsuario = "reader", .UPassword = "p'w", .UDatabase = "Sales",
                                                       .UTable = "Orders", .UKeyCol = "OrderId", .UStoredProcedure = "spUpdateTable_Orders", .Puerto = 1433}
        Source.Insert()
        ' getObjectFromBookId looks the source up by its book key, UCve_bloq.
        Dim Loaded = CLS_Conf_TransfVirtual.getObjectFromBookId(31)
        Assert.Equal({"127.0.0.2", "p'w", "Orders", "OrderId"}, {Loaded.UServidor, Loaded.UPassword, Loaded.UTable, Loaded.UKeyCol})
        Assert.Equal(1433, Loaded.Puerto)

        Loaded.UTable = "Orders2"
        Loaded.Update()
        Assert.Equal("Orders2", New CLS_Conf_TransfVirtual(Loaded.UId).UTable)
        Assert.Equal(Loaded.UId, CLS_Conf_TransfVirtual.findBy(New CLS_Conf_TransfVirtual With {.UCve_bloq = 31, .UDatabase = "Sales"}).Single().UId)
        Assert.Equal(1, Loaded.getConf_VirtualFromProcedure("spUpdateTable_Orders").Rows.Count)

        ' GetInsertScriptOracle writes the row itself. The string port and provider arguments are
        ' stored as the numbers 1521 and 1.
        Loaded.GetInsertScriptOracle("db.example", "scott", "tiger", "ORCL", "spUpdateTable_Ora", "ORCLPDB", "TCP", "1521", "1")
        Dim Oracle = Loaded.getConf_VirtualFromProcedure("spUpdateTable_Ora").Rows(0)
        Assert.Equal({CObj("ORCLPDB"), CObj(1521), CObj(1)}, {Oracle("Service_Name"), Oracle("Puerto"), Oracle("ProveedorBD")})
        ' The last argument is the row's Id_, and the port changes to 1522.
        Loaded.GetUpdateScriptOracle("db.example", "scott", "lion", "ORCL", "spUpdateTable_Ora", "ORCLPDB", "TCP", "1522", "1", CInt(Oracle("Id_")))
        Assert.Equal(1522, New CLS_Conf_TransfVirtual(CInt(Oracle("Id_"))).Puerto)
        ' A port that is not a number makes the insert throw.
        Assert.Throws(Of Exception)(Sub() Loaded.GetInsertScriptOracle("db", "u", "p", "d", "sp", "s", "TCP", "port", "1"))

        Loaded.Delete(Loaded.UId)
        ' After Delete, the lookup returns an object with UId 0, not Nothing.
        Assert.Equal(0, CLS_Conf_TransfVirtual.getObjectFromBookId(31).UId)
    End Sub

    <Fact>
    Public Sub VirtualBookColumnsAreSetUpInTheBookDatabase()
        ' The arrays run in parallel: index i of each array describes one column, and "S" marks a
        ' key column.
        Dim Setup As New CLS_FILE_VIRTUAL_CNF_DATA With {.bookCode = 52, .templateCode = 8, .BookName = "Stores", .WorkSheetName = "Stores", .lastFileImported = "Stores.xls",
                                                         .IncludeColumn = {"Y", "N"}, .ColumnName = {"Code", "Name"}, .ColumnType = {"Texto", "Texto"}, .KeyColumn = {"S", "N"}, .OriginalName = {"Code", "Name"}}
        Setup.saveConf()
        Dim Loaded As New CLS_FILE_VIRTUAL_CNF_DATA(52, 8, "Stores")
        Assert.Equal({"Code", "Name"}, Loaded.ColumnName)
        Assert.Equal({"Y", "N"}, Loaded.IncludeColumn)
        Assert.Equal("Stores.xls", Loaded.lastFileImported)
        ' Given only the book code, the constructor finds template 8 and a single column code of
        ' 0.
        Dim ByBook As New CLS_FILE_VIRTUAL_CNF_DATA(52)
        Assert.Equal(52, ByBook.bookCode)
        Assert.Equal({0}, ByBook.ColumnCode)
        Assert.Equal(8, ByBook.templateCode)
        ' Saving the object loaded by book keeps both column names.
        ByBook.saveConf()
        Assert.Equal({"Code", "Name"}, New CLS_FILE_VIRTUAL_CNF_DATA(52).ColumnName)
        ' Template 8 yields a single row, Code, although two columns were saved.
        Assert.Equal(CObj("Code"), CLS_FILE_VIRTUAL_CNF_DATA.getConfigInfo(8).Rows.Cast(Of DataRow).Single()("COLUMN_NAME"))

        ' Clone copies only the columns. Three more are added, so each row holds the three
        ' original values followed by worksheet, last file and included flag.
        Dim Columns = CLS_FILE_VIRTUAL_CNF_DATA.getConfigInfo(8).Clone()
        Columns.Columns.Add("WORKSHEET_NAME") : Columns.Columns.Add("LAST_FILE_IMPORTED") : Columns.Columns.Add("INCLUIDO")
        Columns.Rows.Add("Total", Nothing, "Numero", "Sheet1", "Other.xls", "Y")
        ' replaceConfigInfo returns 0 when the replacement succeeds and -1 when given Nothing.
        Assert.Equal(0, CLS_FILE_VIRTUAL_CNF_DATA.replaceConfigInfo(8, Columns))
        Assert.Equal(CObj("Total"), CLS_FILE_VIRTUAL_CNF_DATA.getConfigInfo(8).Rows.Cast(Of DataRow).Single()("COLUMN_NAME"))
        Assert.Equal(-1, CLS_FILE_VIRTUAL_CNF_DATA.replaceConfigInfo(8, Nothing))
    End Sub

    <Fact>
    Public Sub VirtualBookColumnRowsAreSavedInConfbloq()
        Dim Column As New CLS_FileVirtualConf With {.Cve_Bloq = 61, .Id_Doc = 4, .Hoja_Trabajo = "Stores", .Des_Bloq = "O'Brien's stores", .Ult_Archivo = "Stores.xls",
                                                    .Inc_Col = "Y", .Nom_Col = "Code", .Tip_Col = "Texto", .Key_Col = "S", .Org_Col = "Code", .Ult_Import = New Date(2026, 5, 1)}
        Dim Id = Column.Insert()
        Dim Loaded As New CLS_FileVirtualConf(Id)
        Assert.Equal({"O'Brien's stores", "Code", "Y"}, {Loaded.Des_Bloq, Loaded.Nom_Col, Loaded.Inc_Col})
        Assert.Equal(New Date(2026, 5, 1), Loaded.Ult_Import)

        Loaded.Nom_Col = "StoreCode"
        Loaded.Update()
        Assert.Equal(Id, CLS_FileVirtualConf.FindBy(New CLS_FileVirtualConf With {.Cve_Bloq = 61, .Nom_Col = "StoreCode"}).Single().Id)
        ' A search that matches nothing returns Nothing, and a Nothing argument throws.
        Assert.Null(CLS_FileVirtualConf.FindBy(New CLS_FileVirtualConf With {.Cve_Bloq = 61, .Nom_Col = "Code"}))
        Assert.Throws(Of Exception)(Function() CLS_FileVirtualConf.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub HeaderDetailImportConfigurationsKeepTheirFieldPairs()
        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "adm", .Iniciales = "ADM"}
        ' Builds one field mapping. ConfigType is "INSERT" or "UPDATE".
        Dim Pair = Function(Kind As String, Source As String, Target As String) New CLS_HeaderDetailImportFieldConfiguration With {.ConfigType = Kind, .SourceField = Source, .TargetField = Target}
        Dim Import As New CLS_HEADERDETAIL_IMPORT With {.HeaderBook = 11, .DetailBook = 12, .ImportBook = 13, .FieldConfig = New List(Of CLS_HeaderDetailImportFieldConfiguration) From {Pair("INSERT", "Code", "StoreCode"), Pair("UPDATE", "Name", "StoreName")}}
        Dim Id = Import.Insert()
        Dim Loaded As New CLS_HEADERDETAIL_IMPORT(Id)
        Assert.Equal({Id, 11, 12, 13}, {Loaded.Id, Loaded.HeaderBook, Loaded.DetailBook, Loaded.ImportBook})
        ' The mappings load back in the order they were saved.
        Assert.Equal({"StoreCode", "StoreName"}, Loaded.FieldConfig.Select(Function(f) f.TargetField))

        Loaded.DetailBook = 14
        ' Update replaces the stored mappings, so removing the second one leaves only Code after
        ' the reload.
        Loaded.FieldConfig.RemoveAt(1)
        Loaded.Update()
        Loaded = New CLS_HEADERDETAIL_IMPORT(Id)
        Assert.Equal(14, Loaded.DetailBook)
        Assert.Equal("Code", Loaded.FieldConfig.Single().SourceField)
        Assert.Equal(Id, CLS_HEADERDETAIL_IMPORT.FindBy(New CLS_HEADERDETAIL_IMPORT With {.DetailBook = 14, .ImportBook = 13}).Single().Id)

        ' The simple report table lists imports by DbeSetfBook, and DeleteLogic takes this one off
        ' it.
        Assert.Contains(CLS_HEADERDETAIL_IMPORT.GetSimpleReportTable().Rows.Cast(Of DataRow), Function(r) CInt(r("DbeSetfBook")) = Id)
        Loaded.DeleteLogic()
        Assert.DoesNotContain(CLS_HEADERDETAIL_IMPORT.GetSimpleReportTable().Rows.Cast(Of DataRow), Function(r) CInt(r("DbeSetfBook")) = Id)
        ' Running an import that has no configuration throws.
        Assert.Throws(Of Exception)(Function() New CLS_HEADERDETAIL_IMPORT().UpdateBook(False))
        Assert.Throws(Of Exception)(Function() CLS_HEADERDETAIL_IMPORT.FindBy(Nothing))

        ' The source table has one row flagged importIsCh = 1 and one flagged 0. The template
        ' table carries the Dbe columns and the two mapped target columns.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE tImportSource (Code VARCHAR(10), Name VARCHAR(50), importIsCh INT); INSERT INTO tImportSource VALUES ('N1', 'North', 1), ('S1', 'South', 0);" &
                                             "CREATE TABLE tImportTemplate (DbeSetfBook INT, DbeInsertador VARCHAR(10), DbeFecha DATETIME, StoreCode VARCHAR(10), StoreName VARCHAR(50))", Cnn)
        Try
            ' Registers a table as a book and returns its new BLOQID, read through SCOPE_IDENTITY.
            Dim Book = Function(Table As String) CInt(SQLDisconectedSchema.ExecuteScalar("INSERT INTO CONF_CTL_BLOQUE (BLOQDS, HEADER_TABLE_NAME) VALUES ('" & Table & "', '" & Table & "'); SELECT SCOPE_IDENTITY()", Cnn))
            Dim Run As New CLS_HEADERDETAIL_IMPORT With {.HeaderBook = Book("tImportSource"), .ImportBook = Book("tImportTemplate"), .FieldConfig = New List(Of CLS_HeaderDetailImportFieldConfiguration) From {Pair("INSERT", "Code", "StoreCode"), Pair("INSERT", "Name", "StoreName")}}
            ' Only the row with importIsCh = 1, N1 North, arrives in the template table.
            Run.UpdateBook(False)
            Dim Row = SQLDisconectedSchema.ExecuteDatatable("SELECT DbeSetfBook, DbeInsertador, StoreCode, StoreName, DbeFecha FROM tImportTemplate", Cnn).Rows.Cast(Of DataRow).Single()
            ' DbeSetfBook holds the import book, and DbeInsertador holds the user's Login, not the
            ' Iniciales.
            Assert.Equal({CObj(Run.ImportBook), CObj("adm"), CObj("N1"), CObj("North")}, Row.ItemArray.Take(4))
            Assert.IsType(Of Date)(Row("DbeFecha"))
        Finally
            SQLDisconectedSchema.ExecuteNonQuery("DROP TABLE tImportSource; DROP TABLE tImportTemplate", Cnn)
        End Try
    End Sub
    <Fact>
    Public Sub VirtualBooksAreCreatedInOneTransactionAndListed()
        Dim BookId = New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = "VirtualSales", .sobrenombre = "SalesVB", .HeaderTableName = "tSalesVB"})
        ' Call is needed to invoke a method directly on a New expression used as a statement.
        Call New CLS_Conf_TransfVirtual With {.UCve_bloq = BookId, .UServidor = "127.0.0.2", .UTable = "Orders", .UKeyCol = "OrderId"}.Insert()
        ' Book id 0 makes the constructor throw.
        Assert.Throws(Of Exception)(Function() New CLS_BookVirtual(0))
        ' Builds one column configuration whose source name is the column name followed by "Src".
        Dim Column = Function(Name As String, Kind As String, Included As String) New CLS_FileVirtualConf With {.Inc_Col = Included, .Nom_Col = Name, .Org_Col = Name & "Src", .Tip_Col = Kind, .Ult_Import = Today}
        Dim Virtual As New CLS_BookVirtual(BookId) With {.FieldConfigurations = New List(Of CLS_FileVirtualConf) From {
            Column("OrderId", "Numero", "Y"), Column("Note", "Texto", "N"), Column("Store", "Numero", "Y")}}

        ' The returned template id links to a new book copy flagged ISVIRTUAL, whose NUMPLANT is
        ' that template.
        Dim TemplateId = Virtual.CreateVirtualBook()
        Dim Copy = CInt(SQLDisconectedSchema.ExecuteScalar("SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE ISVIRTUAL = 1 AND NUMPLANT = " & TemplateId, Cnn))
        Assert.Equal(CObj("VirtualSales"), SQLDisconectedSchema.ExecuteScalar("SELECT DESC_DOC FROM CONF_DOC WHERE CVE_DOC = " & TemplateId, Cnn))
        ' The copy gets the original book's source settings.
        Assert.Equal("OrderId", CLS_Conf_TransfVirtual.getObjectFromBookId(Copy).UKeyCol)
        ' All three columns are copied to the copy, Note included even though it is excluded.
        Assert.Equal(3, CLS_FileVirtualConf.FindBy(New CLS_FileVirtualConf With {.Cve_Bloq = Copy}).Count)
        Dim Keys = SQLDisconectedSchema.ExecuteDatatable("SELECT CAMPO, COORD_Y FROM CVE02 WHERE CVE_PLANT = " & TemplateId & " ORDER BY COORD_Y", Cnn)
        ' CVE02 gets rows only for the two included columns, in order OrderIdSrc at 5 and StoreSrc
        ' at 25. Note gets no row.
        Assert.Equal({"OrderIdSrc", "5", "StoreSrc", "25"}, Keys.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) v.ToString())))
        ' The two access tables link the template and the copy in both directions.
        Assert.Equal(CObj(Copy), SQLDisconectedSchema.ExecuteScalar("SELECT Cve_Bloq FROM TEMPLATE_ACCESS WHERE Cve_Doc = " & TemplateId, Cnn))
        Assert.Equal(CObj(TemplateId), SQLDisconectedSchema.ExecuteScalar("SELECT Cve_Doc FROM BOOK_ACCESS WHERE Cve_Bloq = " & Copy, Cnn))
        ' Two rows are named VirtualSales: the original book and its copy.
        Assert.Equal(2, Virtual.GetSimpleHelpTable().Select("NOMBRE = 'VirtualSales'").Length)
    End Sub

    <Fact>
    Public Sub VirtualBooksAreRefreshedByTheirProcedure()
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE tRefreshVB (Folio INT, Cau INT)", Cnn)
        ' The procedure stores its @BookId and @Folio arguments so the call below can be traced.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE PROCEDURE spUpdateTable_tRefreshVB @BookId INT, @Folio INT AS INSERT INTO tRefreshVB (Folio, Cau) VALUES (@Folio, @BookId)", Cnn)
        Try
            ' The call returns 0 and passes 7 as @BookId and 12 as @Folio, so the stored row has
            ' Folio 12 and Cau 7.
            Assert.Equal(0, CLS_BookVirtual.UpdateBookVirtual(7, 12, "spUpdateTable_tRefreshVB"))
            Assert.Equal({CObj(12), CObj(7)}, SQLDisconectedSchema.ExecuteDatatable("SELECT Folio, Cau FROM tRefreshVB", Cnn).Rows(0).ItemArray)
        Finally
            ' The procedure and its table are dropped even when an assertion fails.
            SQLDisconectedSchema.ExecuteNonQuery("DROP PROCEDURE spUpdateTable_tRefreshVB; DROP TABLE tRefreshVB", Cnn)
        End Try
    End Sub
End Class
