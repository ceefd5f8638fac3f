''' <summary>The book master and an internal book saved through the book layer.</summary>
<Collection("server")>
Public Class BookTests
    ''' <summary>
    ''' Raw SQL for setup and checks runs on this connection string directly, beside the book layer,
    ''' so assertions read what was actually stored.
    ''' </summary>
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' xUnit passes in the shared fixture of the "server" collection. Nothing is kept from it.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' Builds a book with every field filled. The description holds apostrophes, so saving and
    ''' reading it back checks quoting. HeaderTableName stays empty unless a table is given.
    ''' </summary>
    Private Function NewBook(Name As String, Optional Table As String = "") As CLS_BookInfo
        Return New CLS_BookInfo With {.Name = Name, .sobrenombre = Name & " nick", .Description = "O'Brien's book", .TemplateId = 7,
                                      .InitialFolio = 1, .ActualFolio = 5, .LastUser = "ADM", .isMonthlyBook = True, .ModuleName = "Sales",
                                      .Folder = "Main", .Position = 2, .HeaderTableName = Table}
    End Function

    <Fact>
    Public Sub ReservedNamesIgnoreCaseAndSpaces()
        ' The padded lower-case " folio " must still count as reserved, so the check has to trim
        ' the name and ignore case.
        Assert.True(CLS_Book.isReservedName(" folio "))
        Assert.False(CLS_Book.isReservedName("Customer"))
    End Sub

    <Fact>
    Public Sub BookMasterRowsAreSavedSearchedAndCancelled()
        Dim Books As New CLS_Conf_Bloq()
        Dim Id = Books.Insert(NewBook("Invoices"))
        Dim Book = Books.GetBook(Id)
        Assert.Equal({"Invoices", "Invoices nick", "O'Brien's book", "ADM", "Sales"}, {Book.Name, Book.sobrenombre, Book.Description, Book.LastUser, Book.ModuleName})
        Assert.Equal({7L, 1L, 5L, 2L}, {CLng(Book.TemplateId), CLng(Book.InitialFolio), Book.ActualFolio, CLng(Book.Position)})
        Assert.True(Book.isMonthlyBook)
        Assert.Equal(CLS_BookInfo.eStatus.Active, Book.Status)

        Book.Description = "Sales invoices"
        Book.CloseDate = New Date(2026, 12, 31)
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Update runs under es-MX, whose date and number formats differ from the invariant
        ' culture. The CloseDate read back below must still equal 2026-12-31.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            Assert.Equal(1, Books.Update(Book))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        ' The updated book is fetched by its nickname this time, so lookup by sobrenombre is
        ' checked as well as lookup by id.
        Book = Books.GetBook("Invoices nick")
        Assert.Equal("Sales invoices", Book.Description)
        Assert.Equal(New Date(2026, 12, 31), Book.CloseDate)
        Assert.Equal(Id, Books.GetBook_Long("Invoices nick").Id)

        Assert.Equal(Id, Books.FindBy(New CLS_BookInfo With {.Name = "Invoices"}).Single().Id)
        Assert.Contains(Books.SimpleHelp_FindBy(New CLS_BookInfo With {.TemplateId = 7}), Function(b) b.Id = Id)
        Assert.Contains(Books.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("BLOQID")) = Id)
        Assert.Equal(1, Books.GetSimpleHelpTable(7).Rows.Count)
        Assert.Contains(Books.GetBookSimpleReport().Rows.Cast(Of DataRow), Function(r) CInt(r("BLOQID")) = Id)
        ' The partial text "Sa" is expected to find the module "Sales" in the first row of the
        ' result.
        Assert.Equal(CObj("Sales"), Books.GetModuleName("Sa").Rows(0)(0))
        Assert.Contains(Books.GetModulesName().Rows.Cast(Of DataRow), Function(r) r(0).ToString = "Sales")

        ' A header table for the book is created and linked by direct SQL before the logical and
        ' physical deletes run.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Hdr_Invoices (Id INT IDENTITY(1,1) PRIMARY KEY, FOLIO INT, IDTRAMITE INT, IDNEXO INT)", Cnn)
        SQLDisconectedSchema.ExecuteNonQuery("UPDATE CONF_CTL_BLOQUE SET HEADER_TABLE_NAME = 'Hdr_Invoices' WHERE BLOQID = " & Id, Cnn)
        ' DeleteLogic only marks the book Cancelled, so it can still be read. Delete then removes
        ' it, and GetBook gives Nothing.
        Books.DeleteLogic(Id)
        Assert.Equal(CLS_BookInfo.eStatus.Cancelled, Books.GetBook(Id).Status)
        Books.Delete(Id)
        Assert.Null(Books.GetBook(Id))
    End Sub

    <Fact>
    Public Sub BookIdsResolveByName()
        ' This instance gets the connection string explicitly, unlike the parameterless one in the
        ' other tests.
        Dim Books As New CLS_Conf_Bloq(Cnn)
        Dim Id = Books.Insert(NewBook("Orders"))
        ' Surrounding spaces in the name must not prevent the match.
        Assert.Equal(Id, Books.GetBookId(" Orders "))
        Assert.Equal(Id, Books.GetBookId("Orders", Cnn))
        ' An unknown name gives 0, but an empty name is expected to throw.
        Assert.Equal(0, Books.GetBookId("NoSuchBook"))
        ' The next free id is expected to be one above the highest BLOQID stored, which counts the
        ' book just inserted.
        Assert.Equal(CInt(SQLDisconectedSchema.ExecuteScalar("SELECT MAX(BLOQID) FROM CONF_CTL_BLOQUE", Cnn)) + 1, Books.GetNextAvailableBookId())
        Assert.Throws(Of Exception)(Function() Books.GetBookId(""))
    End Sub

    <Fact>
    Public Sub DocumentsOfABookAreCountedByFilter()
        ' Three header rows are inserted, and the third has a NULL FOLIO.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE Hdr_Receipts (Id INT IDENTITY(1,1) PRIMARY KEY, FOLIO INT, Total DECIMAL(18,2)); INSERT INTO Hdr_Receipts (FOLIO, Total) VALUES (1, 10), (2, 20), (NULL, 30)", Cnn)
        Dim Books As New CLS_Conf_Bloq()
        Dim Id = Books.Insert(NewBook("Receipts", "Hdr_Receipts"))
        ' An empty filter counts 2 of the 3 rows, so the row with a NULL FOLIO is expected not to
        ' count as a document.
        Assert.Equal(2, Books.GetNumDocFromFilter(Id, ""))
        ' Totals 20 and 30 pass "Total > 15", but the 30 row has no FOLIO, so only 1 is counted.
        Assert.Equal(1, Books.GetNumDocFromFilter(Id, "WHERE Total > 15"))
        Assert.Throws(Of Exception)(Function() Books.GetNumDocFromFilter(-5, ""))
    End Sub

    <Fact>
    Public Sub SemaphoreConfigurationsAreSavedInTheirInternalBook()
        Dim Semaphores As New CLS_SemaphoreConfigDAL()
        Dim Config As New CLS_SemaphoreConfigInfo With {.Code = "S1", .Name = "Late orders", .Description = "Orders past due", .ScheduleId = 3,
                                                        .GreenFilterId = 11, .YellowFilterId = 12, .RedFilterId = 13, .ReportRedId = 4,
                                                        .DescriptionRed = "late", .UsarAgenda = True}
        ' The id returned by Insert is stored back into Config, because Update and Delete below
        ' find the row by it.
        Config.Id = Semaphores.Insert(Config)
        Assert.True(Config.Id > 0)
        Dim Saved = Semaphores.GetEntityObject(Config.Id)
        Assert.Equal({"S1", "Late orders", "late"}, {Saved.Code, Saved.Name, Saved.DescriptionRed})
        Assert.Equal({3, 4}, {Saved.ScheduleId, Saved.ReportRedId})
        Assert.Equal({11, 12, 13}, {Saved.GreenFilterId, Saved.YellowFilterId, Saved.RedFilterId})
        Assert.True(Saved.UsarAgenda)
        Assert.Equal(Config.Id, Semaphores.GetId("S1"))
        Assert.Equal(Config.Id, Semaphores.GetEntityObject("S1").Id)

        Config.Name = "Very late orders"
        Config.UsarAgenda = False
        Assert.Equal(1, Semaphores.Update(Config))
        Saved = Semaphores.GetEntityObject(Config.Id)
        Assert.Equal("Very late orders", Saved.Name)
        Assert.False(Saved.UsarAgenda)
        ' The name is given in different case from the saved "Very late orders". The match must
        ' ignore case while also filtering on GreenFilterId.
        Assert.Equal(Config.Id, Semaphores.FindBy(New CLS_SemaphoreConfigInfo With {.GreenFilterId = 11, .Name = "very LATE orders"}).Single().Id)
        Assert.Empty(Semaphores.FindBy(New CLS_SemaphoreConfigInfo With {.Code = "S2"}))
        Assert.Equal(CObj(Config.Id), Semaphores.GetSimpleReport().Rows(0)("id"))

        Semaphores.Delete(Config.Id)
        Assert.Null(Semaphores.GetEntityObject(Config.Id))
        Assert.Throws(Of Exception)(Function() Semaphores.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub BookLayerFindsInternalBooksAndWritesTheirRecords()
        ' This sets up a header table, a detail table and a data-dictionary row that registers the
        ' book "Notes_Sist" with them.
        SQLDisconectedSchema.ExecuteNonQuery("CREATE TABLE NotesHdr (NoteId INT IDENTITY(1,1) PRIMARY KEY, Code NVARCHAR(10), Amount DECIMAL(18,2) NULL); " &
                                             "CREATE TABLE NotesDet (NoteId INT, Line NVARCHAR(10)); " &
                                             "INSERT INTO eBOOK_DataDictionaryBooks (DdbName, DdbTableName, DdbDetailTableName) VALUES ('Notes_Sist', 'NotesHdr', 'NotesDet')", Cnn)
        Dim Lines = New List(Of List(Of CLS_FieldValues)) From {New List(Of CLS_FieldValues) From {New CLS_FieldValues("Line", "a", FieldType.Texto)},
                                                                 New List(Of CLS_FieldValues) From {New CLS_FieldValues("Line", "b", FieldType.Texto)}}
        ' The blank Amount is expected to be stored as NULL. The key "O'1" checks quoting of an
        ' apostrophe.
        Dim Id = Functions.InsertinBook("Notes_Sist", New List(Of CLS_FieldValues) From {New CLS_FieldValues("Code", "O'1", FieldType.Clave), New CLS_FieldValues("Amount", " ", FieldType.Numero)}, Lines)
        Assert.Equal(CObj(DBNull.Value), SQLDisconectedSchema.ExecuteScalar("SELECT Amount FROM NotesHdr WHERE Code = 'O''1' AND NoteId = " & Id, Cnn))
        ' The fields include NoteId 99, yet the row is still read back under Id below, so the key
        ' given among the fields must not move the record.
        Assert.Equal(1, Functions.UpdateinBook("Notes_Sist", New List(Of CLS_FieldValues) From {New CLS_FieldValues("NoteId", "99", FieldType.Numero), New CLS_FieldValues("Amount", "2.5", FieldType.Numero)}, Lines.Take(1).ToList(), Id))
        Assert.Equal(CObj(2.5D), SQLDisconectedSchema.ExecuteScalar("SELECT Amount FROM NotesHdr WHERE NoteId = " & Id, Cnn))
        ' HAVING COUNT(*) = 1 returns "a" only if exactly one detail line remains. The two
        ' original lines must therefore be replaced by the single line passed to the update.
        Assert.Equal(CObj("a"), SQLDisconectedSchema.ExecuteScalar("SELECT MAX(Line) FROM NotesDet WHERE NoteId = " & Id & " HAVING COUNT(*) = 1", Cnn))
        ' The internal semaphore book's header table has the same name as the book.
        Assert.Equal("iSemaphoreConfig", Functions.GetHeaderTableName(New CLS_Conf_Bloq().GetBookId("iSemaphoreConfig")))
        Assert.Equal("", Functions.GetHeaderTableName("NoSuchBook"))
        ' An unknown book gives an empty table name above, but inserting into it is expected to
        ' throw.
        Assert.Throws(Of Exception)(Function() Functions.InsertinBook("NoSuchBook", New List(Of CLS_FieldValues), Nothing))
    End Sub
End Class
