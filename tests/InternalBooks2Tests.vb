''' <summary>Internal books, part 2 (IB-28 … IB-54): each book through its DAL, against the schema of the library's scripts.</summary>
<Collection("server")>
Public Class InternalBooks2Tests
    Private ReadOnly Fixture As ServerFixture
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    Public Sub New(fixture As ServerFixture)
        Me.Fixture = fixture
    End Sub

    Private Sub Run(Sql As String)
        SQLDisconectedSchema.ExecuteNonQuery(Sql, Cnn)
    End Sub

    <Fact>
    Public Sub ForumAndMonthPickersListTheirBooks()
        Run("INSERT INTO iQuestions (Name) VALUES ('How to close a month?'); INSERT INTO iForumTopic (Name) VALUES ('Accounting'); INSERT INTO Meses (Id, Name) VALUES (1, 'January'), (2, 'February')")
        Dim Questions = New eBook.DataLayer.InternalBooks.CLS_ForumQuestionDAL().GetSimpleHelpTable()
        Assert.Equal(CObj("How to close a month?"), Questions.Rows(0)("Value"))
        Assert.Equal(CObj("Accounting"), New eBook.DataLayer.InternalBooks.CLS_ForumTopic().GetSimpleHelpTable().Rows(0)("Value"))
        Dim Months = eBook.DataLayer.InternalBooks.CLS_MesesDAL.GetSimpleHelpTable()
        Assert.Equal({"January", "February"}, Months.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
    End Sub

    <Fact>
    Public Sub ProceduresAreCataloguedAndTheirNamesKeptUnique()
        Dim Procedures As New CLS_ProceduresDbDAL()
        Dim Info As New CLS_ProceduresDbInfo With {.Code = "P1", .Name = "usp_Close", .Description = "Closes the month", .StoredProcedure = "SELECT 1", .InteractiveMode = True, .ConfirmationMenssage = "Sure?"}
        Info.Id = Procedures.Insert(Info)
        Dim Saved = Procedures.GetEntityObjects(Info.Id)
        Assert.Equal({"P1", "usp_Close", "SELECT 1", "Sure?"}, {Saved.Code, Saved.Name, Saved.StoredProcedure, Saved.ConfirmationMenssage})
        Assert.True(Saved.InteractiveMode)
        Assert.Throws(Of Exception)(Function() Procedures.Insert(New CLS_ProceduresDbInfo With {.Name = "USP_CLOSE"}))
        Info.Description = "Closes it"
        Info.InteractiveMode = False
        Assert.Equal(1, Procedures.Update(Info))
        Assert.False(Procedures.GetEntityObjects("P1").InteractiveMode)
        Assert.Equal("Closes it", Procedures.GetEntityObjectsByName("usp_Close").Description)
        Assert.Single(Procedures.GetEntityLists("P1"))
        Assert.Contains(Procedures.GetEntityObjects(), Function(p) p.Id = Info.Id)
        Assert.Contains(Procedures.GetSimpleTableHelp().Rows.Cast(Of DataRow), Function(r) CInt(r("PK_PROCEDURES_DB")) = Info.Id)
        Procedures.Delete(Info.Id)
        Assert.Null(Procedures.GetEntityObjects(Info.Id))
    End Sub

    <Fact>
    Public Sub SchemaUpkeepScriptsAddTheirColumnsOnce()
        Run("CREATE TABLE Cuentas (Id INT); INSERT INTO DICCIONARIODETALLE (PK_DICCIONARIO_MAESTRA, CODIGO_00_2, DICCIONARIO_TIPO, CODIGO_02_5, NAME) VALUES (7001, 50, 'DICCIONARIODETALLE', 'I', 'DICCIONARIODETALLE'), (7001, 50, 'COLUMNAS', 'U', 'Cuentas')")
        Assert.True(New CLS_ProceduresDbDAL().UpdateBaseStoredProcedure(New CLS_ProceduresDbInfo With {.Id = 50, .Name = "usp_Accounts", .StoredProcedure = "CREATE PROCEDURE usp_Accounts AS SELECT 1"}))
        Dim Active = "SELECT COUNT(*) FROM sys.columns WHERE name = 'ACTIVE' AND object_id IN (OBJECT_ID('DICCIONARIODETALLE'), OBJECT_ID('Cuentas'))"
        Assert.Equal(CObj(2), SQLDisconectedSchema.ExecuteScalar(Active, Cnn))
        Assert.True(New CLS_Project().FinaleBookVerificationStruct(Cnn))
        Assert.Equal(CObj(1), SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM sys.columns WHERE object_id = OBJECT_ID('ProceduresDb') AND name = 'PK_PROCEDURES_DB'", Cnn))
    End Sub

    <Fact>
    Public Sub ProgramParametersAreSavedPerProcedure()
        Dim Parameters As New CLS_ProgramParametersDAL()
        Dim Info As New CLS_ProgramParametersInfo With {.ProcedureId = 9, .Name = "Month", .Description = "Month to close", .Comparator = "=", .DefaultValue = "1",
                                                        .FieldType = "N", .IdHelp = 3, .Mandatory = True, .Read_Only = True, .Type = "I", .FatherField = "Year"}
        Info.Id = Parameters.Insert(Info)
        Dim Saved = Parameters.GetEntityObjects("Month", 9)
        Assert.Equal(Info.Id, Saved.Id)
        Assert.Equal({"Month to close", "=", "1", "N", "I", "Year"}, {Saved.Description, Saved.Comparator, Saved.DefaultValue, Saved.FieldType, Saved.Type, Saved.FatherField})
        Assert.True(Saved.Mandatory And Saved.Read_Only)
        Info.Mandatory = False
        Info.Name = "Period"
        Parameters.Update(Info)
        Saved = Parameters.GetEntityObjects(Info.Id)
        Assert.Equal("Period", Saved.Name)
        Assert.False(Saved.Mandatory)
        Assert.Single(Parameters.GetEntityObjectsList(9))
        Assert.Contains(Parameters.GetEntityObjects(), Function(p) p.Id = Info.Id)
        Assert.Equal(CObj("Month to close"), Parameters.GetSimpleTableHelp().Rows(0)("Description"))
        Parameters.Delete(Info.Id)
        Assert.Null(Parameters.GetEntityObjects(Info.Id))
        Assert.Null(Parameters.GetEntityObjects(Nothing, 9))
    End Sub
End Class
