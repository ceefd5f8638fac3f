''' <summary>Internal books, from the agenda to complementary template controls, on the eBook and Minetra databases.</summary>
<Collection("server")>
Public Class InternalBooks3Tests
    ''' <summary>
    ''' Connection string for the system database, used only by the raw SQL that seeds tables, views
    ''' and data dictionary rows before the data-access classes read them.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' Taking the fixture lets xUnit supply it for the "server" collection; the body keeps no
    ''' reference, so setup and teardown stay with the fixture.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>Runs Work as the session user Login, with the Minetra connection flag set as given.</summary>
    Private Shared Sub AsUser(Login As String, Work As Action, Optional Minetra As Boolean = False)
        ' Initials are the login upper-cased, so a login of "ana" gives "ANA"; the Minetra sender
        ' test expects that value in the created and modified name columns.
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = Login, .Iniciales = Login.ToUpper()}
        ' The optional flag selects Si or FALSE, so callers pass True only when the work under
        ' test has to see a Minetra connection.
        [GLOBAL].ConnectionExistsDbMinetra = If(Minetra, LORVAVEX.CLS_ENUMERATORS.eBoolean.Si, LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE)
        ' The Finally block clears the user and resets the flag even when an assertion inside Work
        ' throws. It resets to FALSE and Nothing, not to earlier values, so a later test never
        ' inherits this session.
        Try
            Work()
        Finally
            [GLOBAL].gUsuario = Nothing
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
        End Try
    End Sub

    Private Function NewBook(Name As String, Table As String) As Integer
        ' The one name fills the name, sobrenombre and description alike, and the header table
        ' ties the book to a real table. The id that Insert returns is what callers store as a
        ' configuration's BookId.
        Return New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = Name, .sobrenombre = Name, .Description = Name, .HeaderTableName = Table})
    End Function

    <Fact>
    Public Sub AgendaActivitiesAreSavedAndSearched()
        Dim Agenda As New CLS_ScheduleAppointment()
        ' The comment holds an apostrophe, so the round trip checks that a single quote survives
        ' both the save and the read.
        Dim Activity As New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Call", .AssignedUser = "ana", .Comment = "O'Hara", .StartDate = New Date(2026, 3, 2),
                                                              .StartHour = 9, .Notify = True, .ScheduleConfigCode = CLS_ScheduleAppointment.BookName,
                                                              .StatusId = CLS_ScheduleAppointmentInfo.eStatus.InProcess}
        ' The new id returned by Insert is written back onto the object, so the later Update,
        ' FindBy and delete checks can match against it.
        Activity.Id = Agenda.Insert(Activity)
        Dim Saved = Agenda.GetEntityObject(Activity.Id)
        Assert.Equal({"Call", "ana", "O'Hara"}, {Saved.ActivityTypeName, Saved.AssignedUser, Saved.Comment})
        Assert.Equal(New Date(2026, 3, 2), Saved.StartDate)
        Assert.Equal(CLS_ScheduleAppointmentInfo.eStatus.InProcess, Saved.StatusId)
        Assert.True(Saved.Notify)

        Saved.Comment = "done"
        Saved.ReprogDate = New Date(2026, 3, 9)
        ' Update is expected to report exactly one affected row, meaning it matched the record by
        ' the id that Insert assigned.
        Assert.Equal(1, Agenda.Update(Saved))
        Dim Meeting As New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Meeting", .AssignedUser = "ana", .AllDay = True, .Location = "Room 1",
                                                             .StartDate = New Date(2026, 3, 5), .ScheduleConfigCode = CLS_ScheduleAppointment.BookName}
        ' Appointments go through InsertAppointment and UpdateAppointment rather than Insert and
        ' Update. The percentage is set only after the insert, so the read at 47 proves that
        ' UpdateAppointment stored it.
        Meeting.Id = Agenda.InsertAppointment(Meeting)
        Meeting.PercentComplete = 50
        Assert.Equal(1, Agenda.UpdateAppointment(Meeting))
        Saved = Agenda.GetEntityObject(Meeting.Id)
        Assert.True(Saved.AllDay)
        ' PercentComplete is turned into a string so it can share one array comparison with
        ' Location.
        Assert.Equal({"Room 1", "50"}, {Saved.Location, CStr(Saved.PercentComplete)})

        ' The meeting has no comment, so the filter on user and comment "done" should find only
        ' the activity, together with the ReprogDate that was set before the Update.
        Dim Found = Agenda.FindBy(New CLS_ScheduleAppointmentInfo With {.AssignedUser = "ana", .Comment = "done"})
        Assert.Equal(Activity.Id, Found.Single().Id)
        Assert.Equal(New Date(2026, 3, 9), Found.Single().ReprogDate)
        ' A search that matches nothing is expected to return Nothing rather than an empty list.
        ' Callers of FindBy therefore have to test for Nothing before using Single or a loop.
        Assert.Null(Agenda.FindBy(New CLS_ScheduleAppointmentInfo With {.AssignedUser = "nobody"}))
        Assert.Equal(Activity.Id, Agenda.FindBy(New CLS_ScheduleAppointmentInfo With {.AssignedUser = "ana", .StatusId = CLS_ScheduleAppointmentInfo.eStatus.InProcess}).Single().Id)
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        ' es-MX writes dates day first, so searching by ReprogDate under this culture checks that
        ' the date filter does not depend on the thread's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            Assert.Equal(Activity.Id, Agenda.FindBy(New CLS_ScheduleAppointmentInfo With {.AssignedUser = "ana", .ReprogDate = New Date(2026, 3, 9)}).Single().Id)
        Finally
            ' The saved culture is put back in Finally so that later tests on this thread keep
            ' their original formatting.
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        ' With no configuration, the count covers the user's activities that started before the
        ' cut-off. The activity starts on day 2 and the cut-off is day 3; the meeting starts on
        ' day 5, so only one counts.
        Assert.Equal(1, Agenda.GetExpiredActivitiesNumber(Nothing, "ana", New Date(2026, 3, 3)))
        ' A null search object is expected to raise an exception rather than return every row.
        Assert.Throws(Of Exception)(Function() Agenda.FindBy(Nothing))
        ' DeleteAppointment reports one affected row.
        Assert.Equal(1, Agenda.DeleteAppointment(Meeting.Id))
        Assert.Null(Agenda.GetEntityObject(Meeting.Id))
        ' After the delete, the record is no longer found under its id but is still read back
        ' under the negated id with its data intact.
        Assert.Equal("Room 1", Agenda.GetEntityObject(-Meeting.Id).Location)
    End Sub

    <Fact>
    Public Sub UserAgendaReportsOverdueActivitiesAndAppointments()
        ' The configuration is saved against a new book on the Agenda_Sistema table, and binding
        ' it to the agenda at 75 makes it the context for every insert and report below.
        Dim Configs As New CLS_ScheduleConfigDAL()
        Dim Config As New CLS_ScheduleConfigInfo With {.Code = "AG1", .Name = "Sales agenda", .BookId = NewBook("Sales agenda", "Agenda_Sistema")}
        Config.Id = Configs.Insert(Config)
        Dim Agenda As New CLS_ScheduleAppointment With {.ScheduleConfigInfo = Config}
        ' Two starts fall before the cut-off used at 83 and one falls after it, which gives the
        ' counts 2 and 3 checked below.
        For Each Start In {New Date(2026, 1, 10), New Date(2026, 2, 10), New Date(2026, 6, 10)}
            Agenda.Insert(New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Visit", .AssignedUser = "luis", .StartDate = Start})
        Next
        ' One visit belongs to a second user, so the per-user counts can be told apart from the
        ' public count.
        Agenda.Insert(New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Visit", .AssignedUser = "eva", .StartDate = New Date(2026, 1, 5)})

        ' GetSimpleReport takes a raw filter expression; this one keeps only the three visits of
        ' the first user.
        Assert.Equal(3, Agenda.GetSimpleReport("AssignedUser = 'luis'").Rows.Count)
        ' None of the inserted objects set ScheduleConfigCode, yet every row carries AG1, so
        ' Insert takes the code from the bound configuration. An empty filter returns all rows.
        Assert.True(Agenda.GetSimpleReport("").Rows.Cast(Of DataRow).All(Function(r) CStr(r("ScheduleConfigCode")) = "AG1"))
        ' The configuration is not public, so only the first user's two visits that started before
        ' the cut-off count as expired.
        Assert.Equal(2, Agenda.GetExpiredActivitiesNumber(Config, "luis", New Date(2026, 3, 1)))
        Config.IsPublic = True
        ' Once the configuration is public, the second user's visit, which also started before the
        ' cut-off, is counted as well: 2 + 1 = 3.
        Assert.Equal(3, Agenda.GetExpiredActivitiesNumber(Config, "luis", New Date(2026, 3, 1)))
        ' All three of the first user's visits are returned, including the one still in the
        ' future, so GetAppointments does not filter by date.
        Dim Appointments = Agenda.GetAppointments("luis", New List(Of CLS_ScheduleConfigInfo) From {Config})
        Assert.Equal(3, Appointments.Rows.Count)
        ' An empty user name is expected to return Nothing rather than an empty table.
        Assert.Null(Agenda.GetAppointments("", New List(Of CLS_ScheduleConfigInfo) From {Config}))
    End Sub

    <Fact>
    Public Sub AgendaConfigurationsAreValidatedSavedAndListed()
        Dim Configs As New CLS_ScheduleConfigDAL()
        Dim Config As New CLS_ScheduleConfigInfo With {.Code = "AG2", .Name = "Service", .Description = "Service calls", .BookId = 4, .Help1Id = 1, .Help2Id = 2,
                                                       .Help3Id = 3, .ViewName = "v_AG2", .IsPublic = True, .Notificar = True, .ReportId2 = 8, .MailTemplateId3 = 9, .EsAvanzada = "S"}
        ' Every field the validator might require is filled, so ConfigurationIsValid has to accept
        ' it before Insert is called.
        Assert.True(Configs.ConfigurationIsValid(Config))
        Config.Id = Configs.Insert(Config)
        Assert.Equal(Config.Id, Configs.GetId("AG2"))
        Dim Saved = Configs.GetScheduleConfig(Config.Id)
        Assert.Equal({"AG2", "Service", "Service calls", "v_AG2", "S"}, {Saved.Code, Saved.Name, Saved.Description, Saved.ViewName, Saved.EsAvanzada})
        Assert.Equal({4, 8, 9}, {Saved.BookId, Saved.ReportId2, Saved.MailTemplateId3})
        Assert.True(Saved.IsPublic AndAlso Saved.Notificar AndAlso Not Saved.SeguimientoAlTerminar)
        ' A second configuration that reuses the code AG2 is expected to be rejected with an
        ' exception.
        Assert.Throws(Of Exception)(Function() Configs.Insert(New CLS_ScheduleConfigInfo With {.Code = "AG2"}))

        Saved.Name = "Field service"
        Saved.IsPublic = False
        Assert.Equal(1, Configs.Update(Saved))
        ' Reading back by code rather than by id checks the string overload of GetScheduleConfig
        ' against the update.
        Saved = Configs.GetScheduleConfig("AG2")
        Assert.Equal("Field service", Saved.Name)
        Assert.False(Saved.IsPublic)
        ' The search name differs from the stored "Field service" only in case, so FindBy is
        ' expected to match names without regard to case, together with the BookId.
        Assert.Equal(Config.Id, Configs.FindBy(New CLS_ScheduleConfigInfo With {.Name = "field SERVICE", .BookId = 4}).Single().Id)
        ' The help table returns the code in a column named sfield, and GetSchedulesConfig returns
        ' the id in iln_field; callers have to read those column names.
        Assert.Contains(Configs.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CStr(r("sfield")) = "AG2")
        Assert.Contains(Configs.GetSchedulesConfig().Rows.Cast(Of DataRow), Function(r) CInt(r("iln_field")) = Config.Id)

        Assert.Equal(1, Configs.Delete(Config.Id))
        Assert.Null(Configs.GetScheduleConfig(Config.Id))
        ' After Delete, GetId for the code returns 0, the same value it gives for a code that was
        ' never saved.
        Assert.Equal(0, Configs.GetId("AG2"))
    End Sub

    <Fact>
    Public Sub ConfigurationViewListsTheTasksAssignedToIt()
        ' Tasks 1 and 3 are assigned to TK through ll_01527 and task 2 is assigned to OTHER. The
        ' view for TK should therefore join on ibk_00001 and keep only "paint" and "clean".
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Tasks (Id INT IDENTITY(1,1) PRIMARY KEY, ibk_00001 INT, Title NVARCHAR(50)); " &
                                             "INSERT INTO Tasks (ibk_00001, Title) VALUES (1, 'paint'), (2, 'fix'), (3, 'clean'); " &
                                             "INSERT INTO llantia_asigna_tareas1 (ll_01527, ll_tarea) VALUES (1, 'TK'), (3, 'TK'), (2, 'OTHER')", Cnn)
        Dim Config As New CLS_ScheduleConfigInfo With {.Code = "TK", .BookId = NewBook("Tasks", "Tasks")}
        Dim Configs As New CLS_ScheduleConfigDAL()
        ' CreateView creates the database view and also writes its name, "v_" plus the code, back
        ' into the configuration object.
        Configs.CreateView(Config)
        Assert.Equal("v_TK", Config.ViewName)
        Dim Titles = SQLDisconectedSchema.ExecuteDatatable("SELECT Title FROM v_TK ORDER BY Title", Cnn).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))
        ' Sorting by title gives "clean" before "paint"; the task assigned to OTHER is left out.
        Assert.Equal({"clean", "paint"}, Titles)
        ' Calling CreateView a second time for the same code must not throw, so an existing view
        ' is replaced.
        Configs.CreateView(Config)
        ' A configuration whose BookId does not match any book cannot build a view and is expected
        ' to throw.
        Assert.Throws(Of Exception)(Function() Configs.CreateView(New CLS_ScheduleConfigInfo With {.Code = "NB", .BookId = -1}))
    End Sub

    <Fact>
    Public Sub AgendaPreferencesAreKeptInOneRecord()
        ' GetEntityObject takes no key here, so the preferences live in a single record that
        ' Insert creates and Update overwrites.
        Dim Preferences As New CLS_ScheduleUserBookConfigurationDAL()
        Dim Config As New CLS_ScheduleUserConfigurationInfo With {.InitialHour = "08:00", .FinalHour = "18:00", .Interval = 30, .AnticipationDays = 2,
                                                                  .TextColor = Drawing.Color.Red, .BackgroundFinalizadoColor = Drawing.Color.Blue, .GroupType = 1, .ActiveViewType = 3}
        Preferences.Insert(Config)
        Dim Saved = Preferences.GetEntityObject()
        Assert.Equal({"08:00", "18:00", "30"}, {Saved.InitialHour, Saved.FinalHour, CStr(Saved.Interval)})
        ' Colors are compared by ARGB value because Color equality also compares whether a color
        ' is named, and a color rebuilt from a stored number would not equal Color.Red.
        Assert.Equal(Drawing.Color.Red.ToArgb(), Saved.TextColor.ToArgb())
        Assert.Equal(Drawing.Color.Blue.ToArgb(), Saved.BackgroundFinalizadoColor.ToArgb())
        Saved.FinalHour = "20:00"
        Saved.ActiveViewType = 1
        Assert.Equal(1, Preferences.Update(Saved))
        ' Each GetEntityObject call reads the stored record again, so both values come from the
        ' database and not from the updated object.
        Assert.Equal({"20:00", "1"}, {Preferences.GetEntityObject().FinalHour, CStr(Preferences.GetEntityObject().ActiveViewType)})
    End Sub

    <Fact>
    Public Sub SendersAreSavedInTheirBook()
        Dim Senders As New CLS_Sender_DAL()
        Dim Sender As New CLS_Sender_Info With {.Code = "S1", .Email = "billing@example.com", .Description = "Billing"}
        Sender.Id = Senders.Insert(Sender)
        Dim Saved = Senders.GetEntityObject(Sender.Id)
        Assert.Equal({"S1", "billing@example.com", "Billing"}, {Saved.Code, Saved.Email, Saved.Description})
        Assert.Equal(Sender.Id, Senders.GetId("S1"))
        ' An empty code is expected to give 0 rather than throw.
        Assert.Equal(0, Senders.GetId(""))
        Sender.Email = "invoices@example.com"
        Assert.Equal(1, Senders.Update(Sender))
        Assert.Contains(Senders.GetSenders().Rows.Cast(Of DataRow), Function(r) CStr(r("Email")) = "invoices@example.com")
        ' Inserting Nothing is expected to raise an exception.
        Assert.Throws(Of Exception)(Function() Senders.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub SendersAreSavedInTheMinetraBatchTable()
        Dim Minetra As String = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        Dim Senders As New CLS_Sender_DAL()
        ' Before any sender is written, GetSenders on the Minetra connection returns Nothing, not
        ' an empty table.
        Assert.Null(Senders.GetSenders(Minetra))
        ' The trailing True turns on the Minetra flag for this work, and the login supplies the
        ' initials that the audit columns are checked against below.
        AsUser("ana", Sub()
                          Dim Sender As New CLS_Sender_Info With {.Code = "M1", .Email = "a@example.com", .Description = "Batch"}
                          ' This overload takes a connection string. The overloads used inside the
                          ' Using block take a transaction instead, so several calls can share one
                          ' connection.
                          Sender.Id = Senders.Insert(Sender, Minetra)
                          Assert.Equal(Sender.Id, Senders.GetId("M1", Minetra))
                          Assert.Equal("a@example.com", Senders.GetEntityObject(Sender.Id, Minetra).Email)
                          Sender.Description = "Batch two"
                          Assert.Equal(1, Senders.Update(Sender, Minetra))
                          Using Connection As New SqlConnection(Minetra)
                              Connection.Open()
                              ' Insert, GetId and Update all run on this transaction. GetId can
                              ' see the row only because it reads inside the same uncommitted
                              ' transaction.
                              Dim Transaction = Connection.BeginTransaction()
                              Dim Other As New CLS_Sender_Info With {.Code = "M2", .Email = "b@example.com"}
                              Other.Id = Senders.Insert(Other, Transaction)
                              Assert.Equal(Other.Id, Senders.GetId("M2", Transaction))
                              Other.Email = "c@example.com"
                              Assert.Equal(1, Senders.Update(Other, Transaction))
                              ' The commit has to come before the Using block ends, because
                              ' closing the connection with a transaction still pending rolls it
                              ' back and M2 would be lost.
                              Transaction.Commit()
                          End Using
                          Dim Rows = Senders.GetSenders(Minetra).Rows.Cast(Of DataRow)
                          ' At this point M1 and M2 are the only rows, and both were created under
                          ' initials "ANA" through AsUser.
                          Assert.Equal({"ANA", "ANA"}, Rows.Select(Function(r) CStr(r("Creado_Nombre"))))
                          ' The transactional Update of M2 records the new email and the
                          ' modifier's initials as well.
                          Assert.Contains(Rows, Function(r) CStr(r("Email")) = "c@example.com" AndAlso CStr(r("Modificado_Nombre")) = "ANA")
                          Dim Third As New CLS_Sender_Info With {.Code = "M3", .Email = "d@example.com"}
                          ' A plain insert still works after the transactional block, so the
                          ' committed transaction leaves nothing locked or pending.
                          Third.Id = Senders.Insert(Third, Minetra)
                          Assert.Equal(Third.Id, Senders.GetId("M3", Minetra))
                          Assert.Throws(Of Exception)(Function() Senders.Insert(Nothing, Minetra))
                      End Sub, True)
    End Sub

    <Fact>
    Public Sub TemplateHeaderPagesAreSavedAndSearched()
        Dim Page As New CLS_TemplateHeaderPageInfo With {.TemplateId = 12, .Name = "Cover", .Description = "First page", .Order = 2}
        ' These methods are shared, so no instance is needed. The first page gets Order 2 and the
        ' second gets Order 1, so the search at 208 can test the sort order.
        Page.Id = CLS_Template_HDR_Page.Insert(Page)
        CLS_Template_HDR_Page.Insert(New CLS_TemplateHeaderPageInfo With {.TemplateId = 12, .Name = "Index", .Order = 1})
        Dim Saved = CLS_Template_HDR_Page.GetEntityObject(Page.Id)
        Assert.Equal({"Cover", "First page"}, {Saved.Name, Saved.Description})
        Assert.Equal({12, 2}, {Saved.TemplateId, Saved.Order})
        Saved.Name = "Front"
        Assert.Equal(1, CLS_Template_HDR_Page.Update(Saved))
        ' "Index" comes before "Front" even though it was inserted second, so FindBy returns the
        ' pages of a template sorted by Order.
        Assert.Equal({"Index", "Front"}, CLS_Template_HDR_Page.FindBy(New CLS_TemplateHeaderPageInfo With {.TemplateId = 12}).Select(Function(p) p.Name))
        ' A template with no pages is expected to give Nothing rather than an empty list.
        Assert.Null(CLS_Template_HDR_Page.FindBy(New CLS_TemplateHeaderPageInfo With {.TemplateId = 99}))
        Assert.Throws(Of Exception)(Function() CLS_Template_HDR_Page.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub MovementAndAccountTypePickersListTheirBooks()
        ' Each book gets one seeded row, so Rows(0) below is the row just inserted.
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO eTipoMovimiento (Clave, Name) VALUES ('IN', 'Income'); " &
                                             "INSERT INTO TiposDeCuenta (Clave, Description, Name) VALUES ('AS', 'Assets', 'Asset')", Cnn)
        Dim Movement = New CLS_TipoMovimientosDAL().GetSimpleHelpTable().Rows(0)
        ' The help table renames Clave and Name to Codigo and Nombre, and the account table also
        ' renames Description to Descripcion.
        Assert.Equal({"IN", "Income"}, {CStr(Movement("Codigo")), CStr(Movement("Nombre"))})
        Dim Account = New CLS_TiposDeCuentaDAL().GetSimpleHelpTable().Rows(0)
        Assert.Equal({"AS", "Assets", "Asset"}, {CStr(Account("Codigo")), CStr(Account("Descripcion")), CStr(Account("Nombre"))})
        ' The help table also exposes an identity key as idRef, which has to be a positive value.
        Assert.True(CInt(Account("idRef")) > 0)
    End Sub

    <Fact>
    Public Sub TriggerRegistryDeploysAndRegeneratesTriggers()
        ' Registering the table in eBOOK_DataDictionaryBooks lets the trigger's BookNameTrigger of
        ' "Shipments" be resolved to a real table when the trigger is deployed.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Shipments (Id INT IDENTITY(1,1) PRIMARY KEY, Code NVARCHAR(10), Note NVARCHAR(10)); " &
                                             "INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('Shipments', 'Shipments')", Cnn)
        ' Despite the "_Delete" in its name, only the insert flag is set, and the script marks
        ' each inserted row's Note as "seen".
        Dim Trigger As New CLS_TriggersSQL_Info With {.Name = "Cnx_Shipments_Delete", .Code = "T1", .Description = "Marks new shipments", .BookNameTrigger = "Shipments",
                                                      .IsTriggerInserted = 1, .TriggerScript = "UPDATE Shipments SET Note = 'seen' WHERE Id IN (SELECT Id FROM inserted)"}
        Trigger.Id = CLS_TriggersSQL_DAL.Insert(Trigger)
        ' GetEntityObjects returns one object for an id, not a collection.
        Assert.Equal("Marks new shipments", CLS_TriggersSQL_DAL.GetEntityObjects(Trigger.Id).Description)
        Trigger.Description = "Marks shipments"
        Assert.Equal(1, CLS_TriggersSQL_DAL.Update(Trigger))
        Assert.Equal(Trigger.Id, CLS_TriggersSQL_DAL.GetEntityObjectsByCode("T1").Id)
        Assert.Contains(CLS_TriggersSQL_DAL.GetSimpleTableHelp().Rows.Cast(Of DataRow), Function(r) CStr(r("Description")) = "Marks shipments")
        ' Id 0 matches no trigger and returns Nothing.
        Assert.Null(CLS_TriggersSQL_DAL.GetEntityObjects(0))

        ' Deployed on the book's table, the trigger runs on insert and is listed as present.
        Assert.Empty(CLS_TriggersSQL_DAL.GetSimpleHelpTable_TriggersBDDSQL().Rows)
        ' UpdateSQLBDD_Trigger returns True once the script is created on the database table.
        Assert.True(CLS_TriggersSQL_DAL.UpdateSQLBDD_Trigger(Trigger))
        ' The helper inserts a shipment and reads its Note in the same batch, so the returned
        ' value shows what the trigger did to that row.
        Dim Note = Function(Code As String) SQLDisconectedSchema.ExecuteScalar(String.Format("INSERT INTO Shipments (Code) VALUES ('{0}'); SELECT Note FROM Shipments WHERE Code = '{0}'", Code), Cnn)
        ' ExecuteScalar returns an Object, so the expected string is boxed with CObj to compare
        ' the same way.
        Assert.Equal(CObj("seen"), Note("A"))
        ' The database trigger listing carries the registry Id, which ties a deployed trigger back
        ' to its registry record.
        Assert.Equal(CObj(Trigger.Id), CLS_TriggersSQL_DAL.GetSimpleHelpTable_TriggersBDDSQL().Rows(0)("Id"))

        ' Regenerated from dbo.GetStringToTableDef, it fires on every action and no longer marks.
        CLS_TriggersSQL_DAL.UpdateFieldTriggerScript()
        ' The record is reloaded because UpdateFieldTriggerScript changes it in the database, not
        ' the object held in memory.
        Trigger = CLS_TriggersSQL_DAL.GetEntityObjects(Trigger.Id)
        Assert.Equal({1, 1, 1}, {Trigger.IsTriggerInserted, Trigger.IsTriggerUpdated, Trigger.IsTriggerDeleted})
        CLS_TriggersSQL_DAL.UpdateSQLBDD_Trigger(Trigger)
        ' The redeployed trigger no longer holds the update, so the new shipment's Note stays NULL
        ' and comes back as DBNull.Value.
        Assert.Equal(CObj(DBNull.Value), Note("B"))
        ' Exactly one trigger remains on the table, so deploying again replaces the earlier
        ' trigger instead of adding a second one.
        Assert.Equal(1, SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.triggers WHERE parent_id = OBJECT_ID('Shipments')", Cnn))

        CLS_TriggersSQL_DAL.Delete(Trigger.Id)
        ' After Delete, looking the trigger up by code gives Nothing.
        Assert.Null(CLS_TriggersSQL_DAL.GetEntityObjectsByCode("T1"))
    End Sub

    <Fact>
    Public Sub ScreenLayoutsAreKeptAsDefaultOrPerUser()
        Dim Layouts As New CLS_eControlLayout_DAL()
        AsUser("ana", Sub()
                          ' The default layout is marked with IsDefault. The second layout at 263
                          ' has no flag and is saved as the session user's own layout, which is
                          ' why the user running the work matters here.
                          Dim DefaultId = Layouts.Insert(New CLS_eControlLayout_Info With {.FormName = "Orders", .LayoutName = "Grid", .LayoutXml = "<a/>", .IsDefault = True})
                          Dim Mine As New CLS_eControlLayout_Info With {.FormName = "Orders", .LayoutName = "Grid", .LayoutXml = "<b/>"}
                          Mine.Id = Layouts.Insert(Mine)
                          ' The last argument is passed as Nothing here and as an empty string
                          ' below, and both forms have to find the layout.
                          Assert.Equal(DefaultId, Layouts.GetDefaultLayoutId("Orders", "Grid", Nothing))
                          Assert.Equal(Mine.Id, Layouts.GetUserLayoutId("ana", "Orders", "Grid", ""))
                          ' A user who saved no layout gets 0.
                          Assert.Equal(0, Layouts.GetUserLayoutId("luis", "Orders", "Grid", ""))
                          Assert.Equal("<a/>", Layouts.GetDefaultLayout("Orders", "Grid", Nothing).LayoutXml)
                          Mine.LayoutXml = "<c/>"
                          Assert.Equal(1, Layouts.Update(Mine))
                          Assert.Equal("<c/>", Layouts.GetUserLayout("ana", "Orders", "Grid", Nothing).LayoutXml)
                          Assert.True(Layouts.GetEntityObject(DefaultId).IsDefault)
                          ' Only the date part is compared, because the change stamp carries the
                          ' time of the update.
                          Assert.Equal(Date.Today, Layouts.GetLayout_Fha_cambio("Orders", "Grid", Nothing, False).Date)
                          ' DeleteLayoutForms removes both the default and the user layout for
                          ' that form and layout name.
                          Layouts.DeleteLayoutForms("Orders", "Grid", Nothing)
                          Assert.Null(Layouts.GetEntityObject(DefaultId))
                          ' With no layout left, the change date falls back to a fixed early date
                          ' rather than Nothing, so callers can always compare it.
                          Assert.Equal(New Date(1900, 1, 1), Layouts.GetLayout_Fha_cambio("Orders", "Grid", Nothing, True))
                      End Sub)
    End Sub

    <Fact>
    Public Sub ImportLayoutFieldsAndTheirValidationsAreSaved()
        Dim FieldConfigs As New CLS_eLayoutFieldConfig_DAL()
        ' ValueIndex and ValueLenght give the field's position and width in the import layout; the
        ' width is changed to 12 before the read-back.
        Dim Field As New CLS_eLayoutFieldConfig_Info With {.eLayoutBookConfigId = 3, .FieldName = "Amount", .ValueIndex = 10, .ValueLenght = 8, .IsMandatory = True}
        Field.Id = FieldConfigs.Insert(Field)
        Field.ValueLenght = 12
        Assert.Equal(1, FieldConfigs.Update(Field))
        Dim SavedField = FieldConfigs.GetEntityObject(Field.Id)
        ' Every value is turned into a string so that all four can be checked in one array
        ' comparison.
        Assert.Equal({"Amount", "10", "12", "True"}, {SavedField.FieldName, CStr(SavedField.ValueIndex), CStr(SavedField.ValueLenght), CStr(SavedField.IsMandatory)})

        Dim Validations As New CLS_eLayoutFieldValidation_DAL()
        ' The rule points to the field by its new id. The check at 297 proves that this link is
        ' stored.
        Dim Rule As New CLS_eLayoutFieldValidation_Info With {.eLayoutFieldConfigId = Field.Id, .LevelRisk = 0.5, .MessageAlert = "Too big", .ComparatorType = 2, .ComparatorValue = "1000", .Regex = "^\d+$"}
        Rule.Id = Validations.Insert(Rule)
        Rule.MessageAlert = "Over 1000"
        Assert.Equal(1, Validations.Update(Rule))
        Dim SavedRule = Validations.GetEntityObject(Rule.Id)
        Assert.Equal({"Over 1000", "1000", "^\d+$"}, {SavedRule.MessageAlert, SavedRule.ComparatorValue, SavedRule.Regex})
        ' 0.5 is exact in binary floating point, so a plain equality check on the stored risk
        ' level is reliable.
        Assert.Equal(0.5, SavedRule.LevelRisk)
        Assert.Equal(Field.Id, SavedRule.eLayoutFieldConfigId)
        Assert.Null(Validations.GetEntityObject(-1))
    End Sub

    ''' <summary>
    ''' Builds the calendar configuration shared by the two calendar tests. Appointments come from
    ''' Agenda_Sistema and every other source from AptStatus, and each mapping names the source
    ''' column that fills a calendar role. The window starts on a static date and ends ten days
    ''' later.
    ''' </summary>
    Private Shared Function CalendarConfig() As CLS_eSchedulesConfig_Info
        Dim Config As New CLS_eSchedulesConfig_Info With {.Code = "CAL", .Name = "Visits", .Description = "Sales visits", .OutOfInterval = True, .RefreshDataTime = 5,
                                                          .AppointmentDataSource = "Agenda_Sistema", .AppointmentStatusDataSource = "AptStatus",
                                                          .AppointmentLabelDataSource = "AptStatus", .ResourceDataSource = "AptStatus", .ResourceStatusDataSource = "AptStatus"}
        ' StartDateInfo and EndDateInfo are filled in place, so the configuration object has to
        ' create them itself.
        With Config.StartDateInfo
            .Type = CLS_eSchedulesConfig_Info.eDateType.StaticDate
            .StartDate = New Date(2026, 4, 1)
        End With
        With Config.EndDateInfo
            .Type = CLS_eSchedulesConfig_Info.eDateType.Interval
            .IntervalType = CLS_eSchedulesConfig_Info.eIntervalType.NextDays
            .IntervalValue = 10
        End With
        With Config.AppointmentMapping
            .Subject = "ActivityTypeName"
            .Start = "StartDate"
            .End = "EndDate"
            .ResourceId = "AssignedUser"
        End With
        With Config.AppointmentStatusMapping
            .Id = "Code"
            .DisplayName = "Name"
            .Color = "Color"
        End With
        ' Labels and resource statuses map only an Id column, while statuses and resources also
        ' name their display columns.
        Config.AppointmentLabelMapping.Id = "Code"
        Config.ResourceMapping.Id = "Code"
        Config.ResourceMapping.DisplayName = "Name"
        Config.ResourceStatusMapping.Id = "Code"
        Return Config
    End Function

    <Fact>
    Public Sub CalendarViewConfigurationsAreSaved()
        Dim Calendars As New CLS_eSchedulesConfig_DAL()
        Dim Config = CalendarConfig()
        Config.Id = Calendars.Insert(Config)
        Dim Saved = Calendars.GetEntityObject(Config.Id)
        ' The read-back covers top-level fields and fields inside nested mappings, so Insert has
        ' to save the whole configuration, not only its header.
        Assert.Equal({"CAL", "Visits", "Agenda_Sistema", "StartDate", "Name"}, {Saved.Code, Saved.Name, Saved.AppointmentDataSource, Saved.AppointmentMapping.Start, Saved.ResourceMapping.DisplayName})
        Assert.Equal(New Date(2026, 4, 1), Saved.StartDateInfo.StartDate)
        Assert.Equal(CLS_eSchedulesConfig_Info.eIntervalType.NextDays, Saved.EndDateInfo.IntervalType)
        Assert.True(Saved.OutOfInterval)
        Saved.Name = "All visits"
        Assert.Equal(1, Calendars.Update(Saved))
        Assert.Equal("All visits", Calendars.GetEntityObject(Config.Id).Name)
        Assert.Equal(Config.Id, Calendars.GetId("CAL"))
        ' An unknown code gives 0.
        Assert.Equal(0, Calendars.GetId("NONE"))
        Assert.Contains(Calendars.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CStr(r("Cod")) = "CAL")
        ' The first row of GetDate_Types carries the integer value of the start date type that was
        ' saved.
        Assert.Equal(CObj(CInt(CLS_eSchedulesConfig_Info.eDateType.StaticDate)), Calendars.GetDate_Types(Config.Id).Rows(0)("Id"))
        Assert.Throws(Of Exception)(Function() Calendars.Insert(Nothing))
        Assert.Equal(1, Calendars.Delete(Config.Id))
        Assert.Null(Calendars.GetEntityObject(Config.Id))
        ' After Delete, GetId returns the negated id, not 0, so a deleted code can still be told
        ' apart from one that never existed.
        Assert.Equal(-Config.Id, Calendars.GetId("CAL"))
    End Sub

    <Fact>
    Public Sub CalendarDataComesFromTheMappedBooks()
        ' AptStatus is created, seeded with two rows and registered as a book, so every AptStatus
        ' source in the configuration can be resolved by name.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE AptStatus (Id INT IDENTITY(1,1) PRIMARY KEY, Code NVARCHAR(10), Name NVARCHAR(50), Color NVARCHAR(10)); " &
                                             "INSERT INTO AptStatus (Code, Name, Color) VALUES ('OPEN', 'Open', 'green'), ('DONE', 'Done', 'grey'); " &
                                             "INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName) VALUES ('AptStatus', 'AptStatus')", Cnn)
        Dim Agenda As New CLS_ScheduleAppointment()
        ' The window runs from day 1 to day 11 of the start month. This appointment falls inside
        ' it, while the next one is a month later and falls outside.
        Dim Inside = Agenda.InsertAppointment(New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Visit CAL", .StartDate = New Date(2026, 4, 3), .EndDate = New Date(2026, 4, 4)})
        Agenda.InsertAppointment(New CLS_ScheduleAppointmentInfo With {.ActivityTypeName = "Visit CAL", .StartDate = New Date(2026, 5, 3), .EndDate = New Date(2026, 5, 4)})
        Dim Calendars As New CLS_eSchedulesConfig_DAL()
        Dim Config = CalendarConfig()
        ' The time of day is put onto the date-only start, so an appointment starting on day 3 is
        ' expected to start at 9:30 on day 3.
        Config.AptStartDateTimeOfDay = "09:30"

        Dim Appointments = Calendars.GetAppointments(Config, "ActivityTypeName = 'Visit CAL'")
        ' The filter matches both appointments, but only the one inside the window comes back.
        Assert.Equal(CObj(Inside), Appointments.Rows.Cast(Of DataRow).Single()("Id"))
        Assert.Equal(New Date(2026, 4, 3, 9, 30, 0), CDate(Appointments.Rows(0)("Start")))
        ' The status columns are renamed to the role names from the mapping: Code becomes Id, Name
        ' becomes DisplayName and Color keeps its name.
        Assert.Equal({"Id", "DisplayName", "Color"}, Calendars.GetAppointmentStatuses(Config).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Both label codes come back; the test sorts them because the query order is not asserted.
        Assert.Equal({"DONE", "OPEN"}, Calendars.GetAppointmentLabels(Config).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).OrderBy(Function(c) c))
        ' The resource filter is applied to the source column names, and the Name column comes
        ' back as DisplayName.
        Assert.Equal(CObj("Open"), Calendars.GetResources(Config, "Code = 'OPEN'").Rows.Cast(Of DataRow).Single()("DisplayName"))
        Assert.Equal(2, Calendars.GetResourceStatuses(Config).Rows.Count)

        ' The window: a static start, ten days on, a start read from a book's document, whole months.
        Assert.Equal(New Date(2026, 4, 11), Calendars.GetEndDate(New Date(2026, 4, 1), Config.EndDateInfo))
        ' A HelpTable start reads StartDate from the given document in Agenda_Sistema, so the day
        ' passed in is ignored.
        Dim FromDocument As New CLS_eSchedulesConfig_Info.CLS_StartDate_Info With {.Type = CLS_eSchedulesConfig_Info.eDateType.HelpTable, .BookName = "Agenda_Sistema",
                                                                                     .FieldName = "StartDate", .DocumentNumber = Inside, .Exclude = True}
        ' The stored start is day 3 (see 382), and Exclude moves the result one day later, to day
        ' 4.
        Assert.Equal(New Date(2026, 4, 4), Calendars.GetStartDate(Date.Today, FromDocument))
        Dim Months As New CLS_eSchedulesConfig_Info.CLS_EndDate_Info With {.Type = CLS_eSchedulesConfig_Info.eDateType.Interval, .IntervalType = CLS_eSchedulesConfig_Info.eIntervalType.Month, .IntervalValue = 1}
        ' A Month interval counts whole months. From the middle of month 4, a value of 1 runs to
        ' the last day of month 5, which is the 31st.
        Assert.Equal(New Date(2026, 5, 31), Calendars.GetEndDate(New Date(2026, 4, 15), Months))
        Assert.Equal(New Date(2026, 4, 3), Calendars.GetDate("Agenda_Sistema", "StartDate", Inside))
        ' A book name that is not registered is expected to throw rather than return a default
        ' date.
        Assert.Throws(Of Exception)(Function() Calendars.GetDate("NoSuchBook", "StartDate", Inside))
    End Sub

    <Fact>
    Public Sub ComplementaryTemplateControlsKeepTheirFieldRelations()
        Dim Controls As New CLS_ComplementaryTemplateControls()
        AsUser("ana", Sub()
                          ' The caption holds an apostrophe, so the save has to keep the quote
                          ' intact.
                          Dim Control As New CLS_ComplementaryTemplateControlInfo With {.Name = "lblTotal", .Caption = "Total's", .ControlType = CLS_ComplementaryTemplateControlInfo.eTemplateComplementaryControlTypes.TextBox,
                                                                                        .CoordX = 10, .CoordY = 20, .Width = 100, .Height = 12, .TemplateId = 7, .PageIndex = 1,
                                                                                        .SourceType = CLS_ComplementaryTemplateControlInfo.eControlSourceTypes.Book, .SourceId = 3, .TabIndex = 4,
                                                                                        .Relations = New List(Of CLS_ComplementaryTemplateControlRelationInfo) From {New CLS_ComplementaryTemplateControlRelationInfo("Amount", "@Total")}}
                          Control.Id = Controls.Insert(Control)
                          Dim Saved = Controls.GetEntityObject(Control.Id)
                          Assert.Equal({"lblTotal", "Total's"}, {Saved.Name, Saved.Caption})
                          Assert.Equal({10, 20, 100, 12, 7, 1, 3, 4}, {Saved.CoordX, Saved.CoordY, Saved.Width, Saved.Height, Saved.TemplateId, Saved.PageIndex, Saved.SourceId, Saved.TabIndex})
                          Assert.Equal(CLS_ComplementaryTemplateControlInfo.eControlSourceTypes.Book, Saved.SourceType)
                          Assert.Equal({"Amount", "@Total"}, {Saved.Relations.Single().BookSourceField, Saved.Relations.Single().TargetPrompt})

                          Saved.CoordX = 15
                          ' The new list replaces the old relation. GetControlRelations at 406
                          ' returns only @Net and @Tax, so Update drops Amount instead of adding
                          ' to it.
                          Saved.Relations = New List(Of CLS_ComplementaryTemplateControlRelationInfo) From {New CLS_ComplementaryTemplateControlRelationInfo("Tax", "@Tax"),
                                                                                                             New CLS_ComplementaryTemplateControlRelationInfo("Net", "@Net")}
                          Controls.Update(Saved)
                          Assert.Equal(15, Controls.GetEntityObject(Control.Id).CoordX)
                          Assert.Equal({"@Net", "@Tax"}, Controls.GetControlRelations(Control.Id).Select(Function(r) r.TargetPrompt).OrderBy(Function(p) p))
                          ' "lbl" is only the start of "lblTotal", so FindBy matches names
                          ' partially, within template 7.
                          Assert.Equal(Control.Id, Controls.FindBy(New CLS_ComplementaryTemplateControlInfo With {.Name = "lbl", .TemplateId = 7}).Single().Id)
                          Assert.Null(Controls.FindBy(New CLS_ComplementaryTemplateControlInfo With {.Caption = "none"}))
                          ' Id -1 matches no control and gives Nothing.
                          Assert.Null(Controls.GetEntityObject(-1))
                      End Sub)
    End Sub
End Class
