''' <summary>eBOOK books, templates and documents: attachments, templates and their fields, helps, notes, session variables.</summary>
<Collection("server")>
Public Class TemplateTests
    ''' <summary>
    ''' Read once per test instance from GLOBAL.CONFIG. xUnit builds the shared collection fixture
    ''' before this class, and the fixture has already pointed SystemConnectionString at the eBook
    ''' database by then.
    ''' </summary>
    Private ReadOnly Cnn As String = [GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' The fixture argument is not kept. Asking for it is what makes xUnit start the server and
    ''' create the databases before the field initializer above reads the connection string.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' All raw setup and checking SQL goes through here against the system database. That includes
    ''' INSERTs, CREATE TABLE and DROP TABLE, whose result is ignored.
    ''' </summary>
    Private Function Scalar(Sql As String) As Object
        Return SQLDisconectedSchema.ExecuteScalar(Sql, Cnn)
    End Function

    <Fact>
    Public Sub AttachmentsAreStoredReadSearchedAndDeleted()
        ' Names with an apostrophe, such as O'Brien, recur in every test so that each class's
        ' generated SQL is checked against an embedded single quote.
        Dim Files As New CLS_FileAttach()
        Dim Id = Files.Insert(New CLS_FileAttachInfo With {.FileName = "O'Brien.pdf", .FileData = {1, 2, 3}, .ContentType = "application/pdf", .ProgramSec = "INV", .IdSec = 7})
        Dim Second = Files.Insert(New CLS_FileAttachInfo With {.FileName = "b.txt", .FileData = {9}, .ContentType = "text/plain", .ProgramSec = "INV", .IdSec = 7})
        Dim Saved = Files.GetFileAttach(Id, True)
        Assert.Equal({"O'Brien.pdf", "application/pdf", "INV"}, {Saved.FileName, Saved.ContentType, Saved.ProgramSec})
        Assert.Equal(New Byte() {1, 2, 3}, Saved.FileData)
        ' The three-byte payload gives a FileSize of 3.0, so the size is expected to be derived
        ' from the byte count at insert.
        Assert.Equal(3.0F, Saved.FileSize)
        ' Both attachments belong to program INV and id 7. With these flags, the lookup is
        ' expected to return the later one, Second, not the first.
        Assert.Equal(Second, Files.GetFileAttach("INV", 7, False, True).Id)
        Assert.Equal(New Byte() {9}, Files.GetFileData("INV", 7, True))
        Assert.Equal(New Byte() {1, 2, 3}, Files.GetFileData(Id))

        Saved.FileData = {4, 5}
        Files.Update(Saved)
        Assert.Equal(New Byte() {4, 5}, Files.GetFileData(Id))
        ' The search passes ProgramSec "IN" yet finds the "INV" row, so text criteria in FindBy
        ' are expected to match partially rather than exactly.
        Assert.Equal(Id, Files.FindBy(New CLS_FileAttachInfo With {.FileName = "O'Brien.pdf", .ProgramSec = "IN"}, False).Single().Id)
        ' Only IdSec is set, and both attachments share IdSec 7, so the count is 2 even after the
        ' first one's data changed.
        Assert.Equal(2, Files.SimpleHelpFindBy(New CLS_FileAttachInfo With {.IdSec = 7}).Count)
        Assert.Contains(Files.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("ID")) = Second)

        Files.Delete(Id)
        ' After Delete, the id overload returns Nothing. The program-and-id overload instead
        ' returns an object with Id 0 for an unknown key, and a null filter must throw.
        Assert.Null(Files.GetFileAttach(Id, False))
        Assert.Equal(0, Files.GetFileAttach("NONE", 1, False).Id)
        Assert.Throws(Of Exception)(Function() Files.FindBy(Nothing, False))
    End Sub

    <Fact>
    Public Sub ReportTemplateBytesAreStored()
        ' The row is created directly with a NULL filedoc. SCOPE_IDENTITY in the same batch hands
        ' back its key.
        Dim Id = CInt(Scalar("INSERT INTO EF_TempCrystal (filedoc) VALUES (NULL); SELECT SCOPE_IDENTITY()"))
        Dim Files As New CLS_FileAttach()
        Files.UpdatedbEf_TempCrystal(Id, {7, 8})
        Assert.Equal(New Byte() {7, 8}, CType(Scalar("SELECT filedoc FROM EF_TempCrystal WHERE idEF_TempCrystal = " & Id), Byte()))
        ' Passing Nothing is expected to leave the stored bytes {7, 8} untouched rather than
        ' clearing the column.
        Files.UpdatedbEf_TempCrystal(Id, Nothing)
        Assert.Equal(New Byte() {7, 8}, CType(Scalar("SELECT filedoc FROM EF_TempCrystal WHERE idEF_TempCrystal = " & Id), Byte()))
    End Sub

    <Fact>
    Public Sub TemplateMasterRowsAreSavedSearchedAndCancelled()
        ' Estatus is not set here, but the reload reads 'A', so a newly inserted template is
        ' expected to come back active.
        Dim Template As New CLS_CONF_DOC() With {.Desc_Doc = "Client's invoice", .Reporte = "INV", .Cve_Bloq = 31, .Version = "1.0"}
        Dim Id = Template.Insert()
        Template = New CLS_CONF_DOC(Id)
        Assert.Equal({"Client's invoice", "INV", "1.0"}, {Template.Desc_Doc, Template.Reporte, Template.Version})
        Assert.Equal("A"c, Template.Estatus)
        Template.Ult_Pasw = "x'y"
        Template.Update()
        ' Loading by description, apostrophe included, must reach the same row and return the
        ' Ult_Pasw just written by Update.
        Assert.Equal("x'y", New CLS_CONF_DOC("Client's invoice").Ult_Pasw)
        Assert.Equal(Id, CLS_CONF_DOC.FindBy(New CLS_CONF_DOC() With {.Cve_Bloq = 31, .Version = "1.0"}).Single().Cve_Doc)
        Assert.Equal("Client's invoice", CLS_CONF_DOC.SimpleHelp_FindBy(New CLS_CONF_DOC() With {.Reporte = "INV"}).Single().Desc_Doc)
        Assert.Contains(CLS_CONF_DOC.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("CVE_DOC")) = Id)

        ' DeleteLogic only cancels the row. A search without Estatus then returns Nothing, while
        ' one with Estatus 'C' finds it, so the default search leaves cancelled templates out.
        Template.DeleteLogic()
        Assert.Null(CLS_CONF_DOC.FindBy(New CLS_CONF_DOC() With {.Cve_Bloq = 31}))
        Assert.Equal(Id, CLS_CONF_DOC.FindBy(New CLS_CONF_DOC() With {.Cve_Bloq = 31, .Estatus = "C"c}).Single().Cve_Doc)
        ' Delete removes the row for good. Loading by id with an explicit connection then yields
        ' Cve_Doc 0 instead of throwing.
        Template.Delete()
        Assert.Equal(0, New CLS_CONF_DOC(Id, Cnn).Cve_Doc)
    End Sub

    <Fact>
    Public Sub DashboardLevelColumnsAreRead()
        ' The first row stores Tipo as lower-case 'n' and Ocultar as 1. The reads below expect "N"
        ' and True, so the class is expected to upper-case Tipo and turn the bit into a Boolean.
        Scalar("INSERT INTO CONF_NIVEL (IdTablero, Columna, Col_Descri, Tipo, Orden, Tablero, Estatus, Ocultar, ShowPercentage) VALUES (41, 'Total', 'O''Neil total', 'n', 2, 4, 'A', 1, 0), (42, 'Qty', 'Quantity', 'N', 1, 4, 'A', 0, 1)")
        Dim Level As New CLS_CONF_NIVEL(41)
        Assert.Equal({"Total", "O'Neil total", "N", "A"}, {Level.Columna, Level.Col_Descri, Level.Tipo, Level.Estatus})
        Assert.True(Level.Ocultar)
        ' Row 42 has Orden 1 and row 41 has Orden 2. The expected order {42, 41} therefore follows
        ' Orden, not IdTablero.
        Assert.Equal({42, 41}, CLS_CONF_NIVEL.FindBy(New CLS_CONF_NIVEL With {.Tablero = 4}).Select(Function(l) l.IdTablero))
        Assert.Equal(41, CLS_CONF_NIVEL.FindBy(New CLS_CONF_NIVEL With {.Tablero = 4, .Col_Descri = "O'Neil total"}).Single().IdTablero)
        Assert.Throws(Of Exception)(Function() CLS_CONF_NIVEL.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub FilterVariablesAreSavedSearchedAndDeleted()
        ' Insert returns the new key. The test stores that key back on the object because the
        ' later Delete and lookups need it.
        Dim Variable As New CLS_Conf_Variablesx With {.Variable = "@Client", .Descripcion = "Client's code", .Tipo_Dato = "TEXT", .Id_Conf = 5, .EnvironmentVariable = 2}
        Variable.Id = Variable.Insert()
        Dim Saved As New CLS_Conf_Variablesx(Variable.Id)
        Assert.Equal({"@Client", "Client's code", "TEXT"}, {Saved.Variable, Saved.Descripcion, Saved.Tipo_Dato})
        Assert.Equal(2, Saved.EnvironmentVariable)
        Saved.DefValue = "A'1"
        Saved.Update()
        Assert.Equal("A'1", New CLS_Conf_Variablesx(Variable.Id).DefValue)
        ' The filter "Client" finds "@Client", another partial text match, narrowed by Id_Conf 5.
        Assert.Equal(Variable.Id, CLS_Conf_Variablesx.FindBy(New CLS_Conf_Variablesx With {.Id_Conf = 5, .Variable = "Client"}).Single().Id)
        ' Delete returns the number of rows affected, 1 here. After it, a search for Id_Conf 5
        ' gives Nothing rather than an empty list.
        Assert.Equal(1, Saved.Delete())
        Assert.Null(CLS_Conf_Variablesx.FindBy(New CLS_Conf_Variablesx With {.Id_Conf = 5}))
        ' Constructing with id 0 is expected to throw, unlike the template classes, which return
        ' an empty object for a missing key.
        Assert.Throws(Of Exception)(Function() New CLS_Conf_Variablesx(0))
    End Sub

    <Fact>
    Public Sub DocumentNotesAreSavedAndLoaded()
        ' Notes carry no id of their own. The pair of table name and document number is the key
        ' used both to reload and to update.
        Dim Note As New CLS_NOTAS With {.TabName = "Hdr_Notes", .Num_Doc = 3, .Nota = "Client's call"}
        Note.Insert()
        Note = New CLS_NOTAS("Hdr_Notes", 3)
        Assert.Equal("Client's call", Note.Nota)
        Note.Nota = "Paid"
        Note.Update()
        Assert.Equal("Paid", New CLS_NOTAS("Hdr_Notes", 3).Nota)
    End Sub

    <Fact>
    Public Sub FieldNotesAreSavedSearchedAndDeleted()
        ' Tipo_Sec is a Char. It is compared below through CStr because the expected values are
        ' built as a String array.
        Dim Note As New CLS_NOTAS_CAMPO With {.Cve_Bloq = 9, .Num_Doc = 4, .Campo = "Total", .Tipo_Sec = "E"c, .Renglon = 1, .Nota = "It's high"}
        Note.Insert()
        ' The Id assigned by Insert is not kept from the insert call. It comes back on the object
        ' that findBy returns, which is then used for Update and Delete.
        Dim Found = CLS_NOTAS_CAMPO.findBy(New CLS_NOTAS_CAMPO With {.Cve_Bloq = 9, .Campo = "Total"}).Single()
        Assert.Equal({"It's high", "E"}, {Found.Nota, CStr(Found.Tipo_Sec)})
        Found.Nota = "Checked"
        Found.Update()
        Assert.Equal("Checked", New CLS_NOTAS_CAMPO(Found.Id).Nota)
        Found.Delete()
        Assert.Null(CLS_NOTAS_CAMPO.findBy(New CLS_NOTAS_CAMPO With {.Cve_Bloq = 9}))
    End Sub

    <Fact>
    Public Sub SessionVariablesAreSavedSearchedAndCleared()
        ' Session 12 gets two variables, so that deleting one can be told apart from clearing the
        ' whole session.
        Dim Variable As New CLS_SESSVARS_DET With {.Session_Id = 12, .Var_Name = "CLIENT", .Var_Value = "O'Hara"}
        Variable.Insert()
        Call New CLS_SESSVARS_DET With {.Session_Id = 12, .Var_Name = "YEAR", .Var_Value = "2026"}.Insert()
        Assert.Equal("O'Hara", New CLS_SESSVARS_DET(12, "CLIENT").Var_Value)
        Variable.Var_Value = "Smith"
        Variable.Update()
        Assert.Equal("Smith", New CLS_SESSVARS_DET(12, "CLIENT").Var_Value)
        ' The value "Smi" finds "Smith": findBy matches values partially, and Session_Id narrows
        ' the search to one session.
        Assert.Equal("CLIENT", CLS_SESSVARS_DET.findBy(New CLS_SESSVARS_DET With {.Session_Id = 12, .Var_Value = "Smi"}).Single().Var_Name)
        Variable.Delete()
        Assert.Equal("YEAR", CLS_SESSVARS_DET.findBy(New CLS_SESSVARS_DET With {.Session_Id = 12}).Single().Var_Name)
        ' ClearVariables removes every variable of the session at once. Afterwards findBy returns
        ' Nothing.
        CLS_SESSVARS_DET.ClearVariables(12)
        Assert.Null(CLS_SESSVARS_DET.findBy(New CLS_SESSVARS_DET With {.Session_Id = 12}))
        ' In session 13, the name CLIENTS begins with CLIENT. Loading by (13, "CLIENT") must still
        ' return Smith, so the keyed constructor is expected to match the name exactly, unlike
        ' findBy.
        Call New CLS_SESSVARS_DET With {.Session_Id = 13, .Var_Name = "CLIENTS", .Var_Value = "All"}.Insert()
        Call New CLS_SESSVARS_DET With {.Session_Id = 13, .Var_Name = "CLIENT", .Var_Value = "Smith"}.Insert()
        Assert.Equal("Smith", New CLS_SESSVARS_DET(13, "CLIENT").Var_Value)
        CLS_SESSVARS_DET.ClearVariables(13)
    End Sub

    <Fact>
    Public Sub SessionHeadersAreSavedSearchedAndDeleted()
        ' A global current user is set only for this test. The outer Finally clears it so later
        ' tests in the same process do not inherit it.
        gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Iniciales = "ADM"}
        Try
            Call New CLS_SESSVARS_HDR With {.Session_Status = 1, .Create_User = "O'K"}.Insert()
            Dim Session = CLS_SESSVARS_HDR.findBy(New CLS_SESSVARS_HDR With {.Create_User = "O'K"}).Single()
            Assert.Equal(CShort(1), Session.Session_Status)
            ' Create_Date is never supplied. It is expected to be filled with today's date when
            ' the header is inserted.
            Assert.Equal(Today, Session.Create_Date.Date)
            Session.Session_Status = 2
            Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
            ' Under es-MX, dates are written day first and the decimal separator differs. The
            ' Update and the date search must still succeed, so the SQL these calls build is
            ' expected not to depend on the thread culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
            Try
                Assert.Equal(1, Session.Update())
                Assert.Equal(Session.Session_Id, CLS_SESSVARS_HDR.findBy(New CLS_SESSVARS_HDR With {.Create_Date = Session.Create_Date}).Single().Session_Id)
            Finally
                ' The original culture is restored even when an assertion fails, because the
                ' thread may run other tests afterwards.
                Threading.Thread.CurrentThread.CurrentCulture = Culture
            End Try
            Assert.Equal(CShort(2), New CLS_SESSVARS_HDR(Session.Session_Id).Session_Status)
            Session.Delete()
            Assert.Null(CLS_SESSVARS_HDR.findBy(New CLS_SESSVARS_HDR With {.Create_User = "O'K"}))
        Finally
            gUsuario = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Every field gets the same type code, help, flags, filter and default, so fields on different
    ''' templates differ only by template, name and description. The type is read back as "CVE02",
    ''' not "GRL01".
    ''' </summary>
    Private Function NewField(TemplateId As Integer, Name As String, Description As String) As CLS_TemplateFieldInfo
        Return New CLS_TemplateFieldInfo With {.FieldType = "GRL01", .TemplateId = TemplateId, .FieldName = Name, .Description = Description, .SectionType = "E"c,
                                               .HelpId = 3, .IsMandatory = True, .IsKeyField = True, .FilterField = "Active = 1", .DefaultValue = "N/A"}
    End Function

    <Fact>
    Public Sub KeyFieldsAreSavedSearchedAndSharedAcrossTemplates()
        Dim Fields As New CLS_DOC_CVE02()
        ' Insert returns 1, which is read as a row count rather than a key. The field's id is
        ' taken from the later search.
        Assert.Equal(1, Fields.Insert(NewField(51, "Client", "Client's code")))
        Fields.Insert(NewField(52, "Client", "Client"))
        Dim Field = Fields.FindBy(New CLS_TemplateFieldInfo With {.TemplateId = 51, .FieldName = "Client"}).Single()
        Assert.Equal({"CVE02", "Client's code", "Active = 1", "N/A"}, {Field.FieldType, Field.Description, Field.FilterField, Field.DefaultValue})
        Assert.True(Field.IsMandatory AndAlso Field.IsKeyField)
        Assert.Equal(Field.Id, Fields.GetEntityObject(Field.Id).Id)
        ' FilterField "Active" matches both fields' "Active = 1", one on template 51 and one on
        ' 52.
        Assert.Equal(2, Fields.FindBy(New CLS_TemplateFieldInfo With {.FilterField = "Active"}).Count)

        Field.Description = "Customer"
        ' Update changes the Description of the "Client" field on both templates, 51 and 52.
        ' Fields with the same name are therefore expected to be shared across templates on
        ' update.
        Fields.Update(Field)
        Assert.Equal({"Customer", "Customer"}, Fields.FindBy(New CLS_TemplateFieldInfo With {.FieldName = "Client"}).Select(Function(f) f.Description))
        Field.Description = "Locked"
        ' The script built with True changes only this field's row. Afterwards template 51 reads
        ' "Locked" and template 52 keeps "Customer", in that order.
        SqlHelper.ExecuteNonQuery(Fields.GetUpdateScript(Field, True), Cnn)
        Assert.Equal({"Locked", "Customer"}, Fields.FindBy(New CLS_TemplateFieldInfo With {.FieldName = "Client"}).Select(Function(f) f.Description))
        Assert.Equal(2, Fields.SimpleHelp_FindBy(New CLS_TemplateFieldInfo With {.HelpId = 3}).Count)
        Fields.Delete(Field.Id)
        ' Once the field is deleted, GetEntityObject returns Nothing. Inserting Nothing is
        ' expected to throw rather than be ignored.
        Assert.Null(Fields.GetEntityObject(Field.Id))
        Assert.Throws(Of Exception)(Function() Fields.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub TemplateFieldsAreWrittenAsOneBatch()
        ' A CONF_DOC row is inserted first, and CLS_Template loads it by the returned key. Its
        ' Cve_Doc then links the fields in CVE02 through CVE_PLANT.
        Dim Template As New CLS_Template(New CLS_CONF_DOC() With {.Desc_Doc = "Batch"}.Insert())
        ' The list mixes two field objects with a plain string. Only two CVE02 rows are counted
        ' afterwards, so items that are not fields are skipped.
        Dim Fields As New ArrayList From {NewField(Template.Cve_Doc, "Amount", "Amount"), NewField(Template.Cve_Doc, "Date", "Date"), "ignored"}
        Template.VerifyTemplateFields(Cnn, Fields)
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM CVE02 WHERE CVE_PLANT = " & Template.Cve_Doc)))
        Template.VerifyTemplateFields(Cnn, New ArrayList From {NewField(Template.Cve_Doc, "Qty", "Qty")}, False)
        ' The batch sent with the extra False argument still writes the Qty field for the same
        ' template.
        Assert.Equal(CObj("Qty"), Scalar("SELECT DESCRIP FROM CVE02 WHERE CAMPO = 'Qty' AND CVE_PLANT = " & Template.Cve_Doc))
        ' A missing list writes nothing and returns 0.
        Assert.Equal(0, Template.VerifyTemplateFields(Cnn, Nothing))
    End Sub

    <Fact>
    Public Sub RelatedBookNumberingIsRepaired()
        Dim Template As New CLS_Template(New CLS_CONF_DOC() With {.Desc_Doc = "Numbering"}.Insert())
        Dim Id = Template.Cve_Doc
        ' The template gets numbering rows A (tot 1, num_largo 8) and B (tot 1, num_largo 9), and
        ' grouping conditions that tie group 4 to A and group 3 to B.
        Scalar(String.Format("INSERT INTO doc_numsec (cve_doc, cve_sec, tot, num_largo) VALUES ({0}, 'A', 1, 8), ({0}, 'B', 1, 9); INSERT INTO doc_cond_agrup (cve_doc, cve_agrup, cond_valor) VALUES ({0}, 4, 'A'), ({0}, 3, 'B')", Id))
        ' One row is expected to change. A's tot becomes 8 while B's stays 1, as the next
        ' assertion reads.
        Assert.Equal(1, Template.CheckRelatedBookStruct())
        Assert.Equal({8, 1}, {CInt(Scalar("SELECT tot FROM doc_numsec WHERE cve_sec = 'A' AND cve_doc = " & Id)), CInt(Scalar("SELECT tot FROM doc_numsec WHERE cve_sec = 'B' AND cve_doc = " & Id))})
    End Sub

    <Fact>
    Public Sub TemplatesAreLookedUp()
        Dim Id = New CLS_CONF_DOC() With {.Desc_Doc = "Receipt's form", .Reporte = "RCP", .Cve_Bloq = 61}.Insert()
        ' LETRA_ECLESIAL is set by raw SQL because the template object here has no value for it.
        ' GetLastLetter must return that "K".
        Scalar("UPDATE CONF_DOC SET LETRA_ECLESIAL = 'K' WHERE CVE_DOC = " & Id)
        Assert.Equal("Receipt's form", New CLS_Template(Id).Desc_Doc)
        Assert.Equal(Id, New CLS_Template("Receipt's form").Cve_Doc)
        Assert.Equal("RCP", New CLS_Template(Id, Cnn).Reporte)
        Assert.Equal(Id, CLS_Template.FindBy(New CLS_Template() With {.Cve_Bloq = 61, .Desc_Doc = "Receipt's form"}).Single().Cve_Doc)
        Assert.Equal("Receipt's form", CLS_Template.SimpleHelp_FindBy(New CLS_Template() With {.Cve_Bloq = 61, .Reporte = "RCP"}).Single().Desc_Doc)
        ' A search with no match returns Nothing, not an empty list.
        Assert.Null(CLS_Template.FindBy(New CLS_Template() With {.Cve_Bloq = 62}))
        Assert.Equal("K", New CLS_Template().GetLastLetter(Id))
    End Sub

    <Fact>
    Public Sub ViewsAreSearchedAndListed()
        ' PlantillaPadre 5 appears below as ID_TEMP_Bib in the project-by-library listing.
        Dim Id = New CLS_CONF_DOC() With {.Desc_Doc = "Open orders", .Reporte = "V_OPEN", .Cve_Bloq = 71, .PlantillaPadre = 5}.Insert()
        Assert.Equal(Id, New CLS_VIEW().FindBy(New CLS_VIEW() With {.Cve_Bloq = 71}).Single().Cve_Doc)
        Assert.Equal("Open orders", CLS_VIEW.SimpleHelp_FindBy(New CLS_VIEW() With {.Desc_Doc = "Open"}).Single().Desc_Doc)
        ' GetViewId looks a view up by its Reporte name. It returns 0 for an unknown name, as the
        ' last assertion checks.
        Assert.Equal(Id, CLS_VIEW.GetViewId("V_OPEN"))
        Assert.Equal(1, CLS_VIEW.GetSimpleHelpTable(71).Rows.Count)
        Assert.Equal(1, CLS_VIEW.GetSimpleHelpTableExternalBook(71).Rows.Count)
        Assert.Contains(CLS_VIEW.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("Cve_Doc")) = Id)
        Assert.Contains(CLS_VIEW.GetSimpleHelpTableActualizarProyectobyBiblioteca().Rows.Cast(Of DataRow), Function(r) r("NOMBRE_TEMP").ToString = "Open orders" AndAlso CInt(r("ID_TEMP_Bib")) = 5)
        Assert.Equal(Id, New CLS_VIEW(Id).Cve_Doc)
        Assert.Equal(0, CLS_VIEW.GetViewId("NoSuchView"))
    End Sub

    Private Function NewHelp(Code As String, Table As String) As CLS_TabEstInfo
        ' Every help built here reads columns Code and Name under the headers Key and "Color's
        ' name" for book 81. Only its code and table change.
        Return New CLS_TabEstInfo With {.Code = Code, .Description = "Colors", .TableName = Table, .Field1 = "Code", .Field2 = "Name", .Header1 = "Key", .Header2 = "Color's name", .MultipleBookId = 81}
    End Function

    <Fact>
    Public Sub HelpDefinitionsAreSavedSearchedAndCancelled()
        Dim Helps As New CLS_TAB_EST()
        ' Insert returns the new key. The stored help comes back active without Status having been
        ' set.
        Dim Id = Helps.Insert(NewHelp("COLORS", "Colors"))
        Dim Help = Helps.GetTab_Est(Id)
        Assert.Equal({"COLORS", "Colors", "Color's name"}, {Help.Code, Help.TableName, Help.Header2})
        Assert.Equal(CLS_TabEstInfo.eStatus.Activo, Help.Status)
        Assert.Equal(Id, Helps.GetTab_Est_("COLORS"))
        Help.Header1 = "Code"
        Assert.Equal(1, Helps.Update(Help))
        Assert.Equal(Id, Helps.FindBy(New CLS_TabEstInfo With {.MultipleBookId = 81, .Header1 = "Code"}).Single().Id)
        ' An empty filter object lists every help, this one included.
        Assert.Contains(Helps.FindBy(New CLS_TabEstInfo), Function(h) h.Id = Id)
        ' DeleteLogic returns 1 and only flips Status to InActivo. Delete then removes the row,
        ' after which GetTab_Est gives Nothing and the code lookup gives 0.
        Assert.Equal(1, Helps.DeleteLogic(Id))
        Assert.Equal(CLS_TabEstInfo.eStatus.InActivo, Helps.GetTab_Est(Id).Status)
        Assert.Equal(1, Helps.Delete(Id))
        Assert.Null(Helps.GetTab_Est(Id))
        Assert.Equal(0, Helps.GetTab_Est_("COLORS"))
    End Sub

    <Fact>
    Public Sub FieldHelpIsFoundOrCreated()
        Dim Books As New CLS_Conf_Bloq()
        ' The book's HeaderTableName, Hdr_Sales, becomes the help's table. The new book id
        ' prefixes the help code, as in "<BookId>-Total".
        Dim BookId = Books.Insert(New CLS_BookInfo With {.Name = "Sales", .sobrenombre = "Sales", .Description = "Sales", .HeaderTableName = "Hdr_Sales"})
        Dim Helps As New CLS_TAB_EST()
        Dim Id = Helps.GetBindingId("Sales", "Total", "Sale's total")
        Dim Help = Helps.GetTab_Est(Id)
        Assert.Equal({BookId & "-Total", "Hdr_Sales", "Total", "Sale's total"}, {Help.Code, Help.TableName, Help.Field1, Help.Header1})
        ' A second call with the same book and field returns the existing id, so no duplicate help
        ' is created.
        Assert.Equal(Id, Helps.GetBindingId("Sales", "Total", "Sale's total"))
        ' An unknown book yields 0, but an empty field name throws.
        Assert.Equal(0, Helps.GetBindingId("NoSuchBook", "Total", ""))
        Assert.Throws(Of Exception)(Function() Helps.GetBindingId("Sales", "", ""))
    End Sub
    ''' <summary>Makes the help table NALCPS.Colors, which the caller drops: the schema test compares this database with a new one.</summary>
    Private Function NewColors(Code As String) As CLS_TabEstInfo
        Dim Helps As New CLS_HELP()
        ' Four rows with 'B' twice. Reads that collapse duplicates give three rows, while
        ' GetAllHelpTable keeps all four.
        Scalar("CREATE TABLE NALCPS.Colors (Code VARCHAR(10), Name VARCHAR(50)); INSERT INTO NALCPS.Colors VALUES ('R', 'Red'), ('G', 'Green'), ('B', 'Blue'), ('B', 'Blue')")
        Return Helps.GetHelp(Helps.Insert(NewHelp(Code, "Colors")))
    End Function

    <Fact>
    Public Sub HelpDefinitionsAreLookedUp()
        Try
            Dim Helps As New CLS_HELP()
            Dim Help = NewColors("HLP_COLORS")
            Assert.Equal("Color's name", Help.Header2)
            Assert.Equal(Help.Id, Helps.GetHelpId("HLP_COLORS"))
            Assert.Equal(Help.Id, Helps.FindBy(New CLS_TabEstInfo With {.Code = "HLP_COLORS", .MultipleBookId = 81, .TableName = "Colors"}).Single().Id)
            ' With no match, this FindBy returns an empty collection, unlike the other classes'
            ' FindBy, which return Nothing.
            Assert.Empty(Helps.FindBy(New CLS_TabEstInfo With {.Code = "HLP_COLORS", .Status = CLS_TabEstInfo.eStatus.InActivo}))
            ' In the simple help table, the PlantillasCOnsorcio column carries the help's table
            ' name.
            Assert.Contains(Helps.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CInt(r("help_id")) = Help.Id AndAlso r("PlantillasCOnsorcio").ToString = "Colors")
            Assert.Throws(Of Exception)(Function() Helps.FindBy(Nothing))
        Finally
            Scalar("DROP TABLE NALCPS.Colors")
        End Try
    End Sub

    <Fact>
    Public Sub HelpDataIsRead()
        Try
            Dim Helps As New CLS_HELP()
            Dim Help = NewColors("HLP_DATA")
            ' Sizes exists so that the same help definition can later be pointed at another table
            ' by changing only TableName.
            Scalar("CREATE TABLE NALCPS.Sizes (Code VARCHAR(10), Name VARCHAR(50)); INSERT INTO NALCPS.Sizes VALUES ('S', 'Small'), ('L', 'Large')")
            ' From R, G, B, B the result is B, G, R: each code once, sorted.
            Assert.Equal({"B", "G", "R"}, Helps.GetHelpTable(Help, "").Rows.Cast(Of DataRow).Select(Function(r) r("CODE").ToString))
            ' The second argument is a SQL-style condition on the help table's columns, here
            ' giving only Green.
            Assert.Equal(1, Helps.GetHelpTable(Help, "Name LIKE 'G%'").Rows.Count)
            Assert.Equal(3, Helps.GetHelpTableLength(Help, ""))
            ' The filter Code = 'B' matches two stored rows but counts 1, because the length
            ' counts distinct rows.
            Assert.Equal(1, Helps.GetHelpTableLength(Help, "Code = 'B'"))
            ' The schema table has the columns Code and Name and no rows.
            Dim Schema = Helps.GetHelpTableSchema(Help)
            Assert.Equal({"Code", "Name"}, Schema.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal(0, Schema.Rows.Count)
            ' The top ten holds only the three distinct rows that exist.
            Assert.Equal(3, Helps.GetTop10HelpTable(Help).Rows.Count)
            ' The column names become the headers Key and "Color's name".
            Assert.Equal({"Key", "Color's name"}, Helps.GetTop10HelpTableWithDisplayName(Help).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal(4, Helps.GetAllHelpTable(Help).Rows.Count)
            Assert.True(Helps.ChkifExistsinHelp(Help, "R"))
            ' A code containing a quote returns False instead of failing, so the value is expected
            ' to be escaped.
            Assert.False(Helps.ChkifExistsinHelp(Help, "X'"))
            Help.TableName = "Sizes"
            ' After the switch to Sizes, a Nothing filter counts both size rows, which shows
            ' Nothing is read as no filter.
            Assert.Equal(2, Helps.GetHelpTableLength(Help, Nothing))
            Assert.Throws(Of Exception)(Function() Helps.GetHelpTable(Nothing, ""))
        Finally
            Scalar("DROP TABLE NALCPS.Colors; DROP TABLE NALCPS.Sizes")
        End Try
    End Sub

    <Fact>
    Public Sub BookRelationsAreListed()
        ' Master book 91 links to 92 and 93 through TEMPLATE_RELATIONS and to 94 through
        ' TEMPLATE_QUESTION. The listing below is expected to merge both sources.
        Scalar("INSERT INTO TEMPLATE_RELATIONS (MasterBookId, SubBookId) VALUES (91, 92), (91, 93); INSERT INTO TEMPLATE_QUESTION (TemplateId, SubBookId) VALUES (91, 94)")
        Dim Helps As New CLS_HELP()
        ' Once made distinct and sorted, the SubBookIds for book 91 are expected to be 0, 92, 93
        ' and 94.
        Assert.Equal({0, 92, 93, 94}, Helps.GetBookRelations(91).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("SubBookId"))).Distinct().OrderBy(Function(i) i))
        Assert.Contains(Helps.GetBookRelations().Rows.Cast(Of DataRow), Function(r) CInt(r("MasterBookId")) = 91 AndAlso CInt(r("SubBookId")) = 94)
        Assert.Empty(Helps.GetBookRelations(95).Rows)
    End Sub

    <Fact>
    Public Sub RelatedKeyConfigurationsAreRead()
        ' The first relation fills every column, including Tipo_Ayuda 'M'. The second has only a
        ' type, a book and a field, and shares Cve_Bloq 101.
        Dim Id = CInt(Scalar("INSERT INTO Tb_IDRELACIONAL (TAB_Ayuda, Cpo_Ayuda, Enc_DetAyuda, Tipo_Ayuda, Cve_Bloq, Tab_Bloq, Num_Doc, TipoSec, Enc_Det, Campo, DATO) VALUES ('Hdr_Clients', 'Code', 1, 'M', 101, 'Hdr_Orders', 5, 'E', 2, 'Client', 7); SELECT SCOPE_IDENTITY()"))
        Scalar("INSERT INTO Tb_IDRELACIONAL (Tipo_Ayuda, Cve_Bloq, Campo) VALUES ('U', 101, 'Other')")
        Dim Relation As New CLS_IDRELACIONAL(Id)
        Assert.Equal({"Hdr_Clients", "Code", "Hdr_Orders", "Client"}, {Relation.Tab_Ayuda, Relation.Campo_Ayuda, Relation.Tab_Bloq, Relation.Campo})
        ' The stored 'M' is read as HelpType.Multiple, and Campo_Ayuda is filled from the
        ' Cpo_Ayuda column.
        Assert.Equal(ModEnums.HelpType.Multiple, Relation.Tipo_Ayuda)
        ' Adding the help type to Cve_Bloq 101 leaves only the first relation. Cve_Bloq alone
        ' finds both.
        Assert.Equal(Id, CLS_IDRELACIONAL.FindBy(New CLS_IDRELACIONAL With {.Cve_Bloq = 101, .Tipo_Ayuda = ModEnums.HelpType.Multiple}).Single().Id)
        Assert.Equal(2, CLS_IDRELACIONAL.FindBy(New CLS_IDRELACIONAL With {.Cve_Bloq = 101}).Count)
        Assert.Throws(Of Exception)(Function() CLS_IDRELACIONAL.FindBy(Nothing))
    End Sub

    <Fact>
    Public Sub BlockingDocumentsAreRegisteredAndUpdated()
        ' GUARDAR_ registers book 111 and document 6 with CVE_ENC left NULL. ACTUALIZAR_ then
        ' fills CVE_ENC for that same pair.
        CLS_IDRELACIONAL.GUARDAR_(111, 6)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Tb_IDBLOQUEADOR WHERE CVE_BLOQ = 111 AND NUM_DOC = 6 AND CVE_ENC IS NULL")))
        CLS_IDRELACIONAL.ACTUALIZAR_(111, 6, 33)
        Assert.Equal(CObj(33), Scalar("SELECT CVE_ENC FROM Tb_IDBLOQUEADOR WHERE CVE_BLOQ = 111 AND NUM_DOC = 6"))
    End Sub

    <Fact>
    Public Sub DocumentUseInAHelpIsChecked()
        Try
            ' Only Hdr_Blocks_Det is created, while the calls pass "Hdr_Blocks". The method is
            ' expected to look in the _Det table for an ENC_DET equal to the document number.
            Scalar("CREATE TABLE Hdr_Blocks_Det (Id INT IDENTITY(1,1), ENC_DET INT); INSERT INTO Hdr_Blocks_Det (ENC_DET) VALUES (4), (4), (1)")
            Assert.True(CLS_IDRELACIONAL.DocumentisUsedinHelp("Hdr_Blocks", 4))
            Assert.False(CLS_IDRELACIONAL.DocumentisUsedinHelp("Hdr_Blocks", 5))
            Assert.Throws(Of Exception)(Function() CLS_IDRELACIONAL.DocumentisUsedinHelp("", 4))
        Finally
            Scalar("DROP TABLE Hdr_Blocks_Det")
        End Try
    End Sub

    <Fact>
    Public Sub IntegratorFindsADocumentByFilter()
        Try
            ' Acme gets nid 1 and Beta gets nid 2. The book registered next points at this header
            ' table by name.
            Scalar("CREATE TABLE Hdr_Integrator (nid INT IDENTITY(1,1) PRIMARY KEY, Client VARCHAR(50), Total INT); INSERT INTO Hdr_Integrator (Client, Total) VALUES ('Acme', 10), ('Beta', 20)")
            Call New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = "Integrator", .sobrenombre = "Integrator", .HeaderTableName = "Hdr_Integrator"})
            Dim Integrator As New CLS_INTEGRATOR()
            ' The filter picks Beta, so the id is 2. An empty filter gives 0, and an unknown book
            ' throws.
            Assert.Equal(2, Integrator.GetDocumentId("Integrator", "Client = 'Beta'"))
            Assert.Equal(0, Integrator.GetDocumentId("Integrator", ""))
            Assert.Throws(Of Exception)(Function() Integrator.GetDocumentId("NoSuchBook", "nid = 1"))
        Finally
            Scalar("DROP TABLE Hdr_Integrator")
        End Try
    End Sub

    <Fact>
    Public Sub IntegratorSavesFieldValues()
        ' The table is created before the Try, so DROP runs only once it exists.
        Scalar("CREATE TABLE Hdr_Relational (nid INT IDENTITY(1,1) PRIMARY KEY, Client VARCHAR(50), Total INT)")
        Try
            Call New CLS_Conf_Bloq().Insert(New CLS_BookInfo With {.Name = "Relational", .sobrenombre = "Relational", .HeaderTableName = "Hdr_Relational"})
            Dim Integrator As New CLS_INTEGRATOR()
            Dim Values As New DataTable()
            ' Each row names a column, a type word and the value as text. The typed column Total
            ' receives "30" as the number 30, and O'Brien must arrive quoted.
            Values.Columns.Add("Field") : Values.Columns.Add("Type") : Values.Columns.Add("Value")
            Values.Rows.Add("Client", "Texto", "O'Brien")
            Values.Rows.Add("Total", "Numero", "30")
            Integrator.SaveRelationalFieldValue("Relational", Values)
            Assert.Equal(CObj(30), Scalar("SELECT Total FROM Hdr_Relational WHERE Client = 'O''Brien'"))
            Integrator.SaveRelationalFieldValue("Relational", Nothing)
            ' Saving with Nothing adds no row, so the count stays at the single row saved before.
            Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM Hdr_Relational"))
        Finally
            Scalar("DROP TABLE Hdr_Relational")
        End Try
    End Sub

    <Fact>
    Public Sub DocumentRowsAreLoadedAndSaved()
        ' UID has no default and must be supplied. Document 5 has Pen and skip, and document 6 has
        ' Ink.
        Scalar("CREATE TABLE Doc_Lines (UID UNIQUEIDENTIFIER NOT NULL PRIMARY KEY, CVETAB INT NULL, NumEncDoc INT NULL, Item VARCHAR(50) NULL); " &
               "INSERT INTO Doc_Lines VALUES (NEWID(), 1, 5, 'Pen'), (NEWID(), 1, 5, 'skip'), (NEWID(), 2, 6, 'Ink')")
        Try
            Dim Document As New CLS_Book_Document("Doc_Lines")
            ' Constructing with a table name loads that table's four columns.
            Assert.Equal(4, Document.dtDocument.Columns.Count)
            Document.PredefinedFilter = "Item <> 'skip'"
            Document.Num_Doc = 5
            ' After PredefinedFilter and Num_Doc are set, dtDocument holds only document 5's rows
            ' that pass the filter, which is just Pen.
            Assert.Equal("Pen", Document.dtDocument.Rows.Cast(Of DataRow).Single()("Item"))
            Document.dtDocument.Rows(0)("Item") = "Pencil"
            ' Update(False) writes the edited row back, turning Pen into Pencil.
            Document.Update(False)
            Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM Doc_Lines WHERE Item = 'Pencil' AND NumEncDoc = 5"))

            Dim Header As New CLS_Book_Document("Doc_Lines", Cnn)
            Header.Num_Doc = 7
            ' Two new rows are added but only the first is filled, and UID is never set. The count
            ' still rises from 3 to 5, so Update(True) inserts both rows and supplies their keys.
            Header.dtDocument.Rows.Add(Header.dtDocument.NewRow())
            Header.dtDocument.Rows.Add(Header.dtDocument.NewRow())
            Header.dtDocument.Rows(0)("CVETAB") = 9
            Header.dtDocument.Rows(0)("NumEncDoc") = 7
            Header.dtDocument.Rows(0)("Item") = "Paper"
            Header.Update(True)
            Assert.Equal(CObj("Paper"), Scalar("SELECT Item FROM Doc_Lines WHERE NumEncDoc = 7"))
            ' GetCve_Enc returns the saved row's CVETAB, 9. A fresh document with no Num_Doc
            ' returns 0.
            Assert.Equal(9, Header.GetCve_Enc())
            Assert.Equal(CObj(5), Scalar("SELECT COUNT(*) FROM Doc_Lines"))
            Assert.Equal(0, New CLS_Book_Document("Doc_Lines").GetCve_Enc())
            ' A table that does not exist makes the constructor throw.
            Assert.Throws(Of Exception)(Function() New CLS_Book_Document("NoSuchTable"))
        Finally
            Scalar("DROP TABLE Doc_Lines")
        End Try
    End Sub
End Class
