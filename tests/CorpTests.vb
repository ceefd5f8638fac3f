''' <summary>Usage statistics, groups, projects and users of the Minetra database.</summary>
<Collection("server")>
Public Class CorpTests
    ''' <summary>
    ''' Corporate database connection string; the test does all setup inserts and direct checks
    ''' through SqlHelper with it.
    ''' </summary>
    Private ReadOnly Minetra As String = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString

    ''' <summary>
    ''' The fixture is not used. The constructor takes it only so that xUnit runs this class inside
    ''' the server collection.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    <Fact>
    Public Sub StatisticsEventsArePushedSentAndCleaned()
        Dim Log As New CLS_BitacoraEstadisticas_DAL()
        Dim User As New Classes.CLS_USUARIO With {.ID = 5, .Iniciales = "OB", .Nombre = "O'Brien"}
        ' Before ConnectionExistsDbMinetra is set to TRUE, PushBitacora writes nothing and returns
        ' 0. The identical call below returns 1 once the flag is on.
        Assert.Equal(0, Log.PushBitacora(User, Welravia.EntityObjects.CLS_BitacoraInfo.eType.Warning, "it's done", "PC1", "Sales", "Orders", 0, 3, "1.0", "LIC-1"))
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        ' The Finally block turns the global flag off again, so other tests in the collection do
        ' not see it left on.
        Try
            Assert.Equal(1, Log.PushBitacora(User, Welravia.EntityObjects.CLS_BitacoraInfo.eType.Warning, "it's done", "PC1", "Sales", "Orders", 0, 3, "1.0", "LIC-1"))
            Dim Top = Log.GetTopBitacora()
            Dim Entry = Log.GetBitacora(Top.Rows(0))
            Assert.Equal({"it's done", "O'Brien", "LIC-1", "Sales"}, {Entry.Message, Entry.UsrNameBita, Entry.License, Entry.ModuBita})
            ' A Warning entry is stored with LogType 1, and SendAttempts starts at 0.
            Assert.Equal({5, 3, 1, 0}, {Entry.UserId, Entry.ProjectId, Entry.LogType, Entry.SendAttempts})
            Assert.Equal(Today, Entry.CreationDate.Date)
            ' Each UpdateSentAttempt adds one to SendAttempts for the rows in Top and stores their
            ' Enviado value. The first call gives 1 while Enviado is 0; after Enviado is set, the
            ' second call gives 2 with Enviado 1.
            Log.UpdateSentAttempt(Top)
            Assert.Equal(CObj(1), SqlHelper.ExecuteScalar("SELECT SendAttempts FROM BITA WHERE Enviado = 0 AND Id = " & Entry.Id, Minetra))
            Top.Rows(0)("Enviado") = True
            Log.UpdateSentAttempt(Top)
            Assert.Equal(CObj(2), SqlHelper.ExecuteScalar("SELECT SendAttempts FROM BITA WHERE Enviado = 1 AND Id = " & Entry.Id, Minetra))
            ' CleanSent deletes rows that are marked as sent, so the entry is gone afterwards.
            Log.CleanSent()
            Assert.Equal(CObj(0), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM BITA WHERE Id = " & Entry.Id, Minetra))
            Assert.Throws(Of Exception)(Function() Log.GetBitacora(Nothing))
        Finally
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
        End Try
    End Sub

    <Fact>
    Public Sub GroupsAndUsersAreReadFromTheMinetraDatabase()
        ' A quote inside a code is written doubled in SQL, so the group is stored as G'1. Two
        ' users belong to G'1 and one to G2, for three users in all.
        SqlHelper.ExecuteNonQuery("INSERT INTO ADM_GRUPOS (Codigo) VALUES ('G''1'); INSERT INTO ADM_USUARIOS (CLOGIN, CNOMBRE, CINICIALES, CGRUPO) VALUES ('ana', 'Ana', 'AN', 'G''1'), ('bob', 'Bob', 'BB', 'G''1'), ('cy', 'Cy', 'CY', 'G2')", Minetra)
        Assert.Equal("G'1", CLS_Group_DAL.GetGroupByCode("G'1").Clave)
        ' A code that matches no group returns Nothing, not an empty object, and the user lookups
        ' behave the same way.
        Assert.Null(CLS_Group_DAL.GetGroupByCode("none"))
        Assert.Equal(3, CLS_User_DAL.GetAllUsers().Rows.Count)
        Assert.Equal("Ana", CLS_User_DAL.GetUserByLogin("ana").Nombre)
        Assert.Equal("bob", CLS_User_DAL.GetUserByInitials("BB").Login)
        Assert.Null(CLS_User_DAL.GetUserByLogin("o'neil"))
        ' Only the two G'1 users come back. A group with no users gives Nothing rather than an
        ' empty list.
        Assert.Equal({"AN", "BB"}, CLS_User_DAL.GetUsersByGroup("G'1").Select(Function(u) u.Iniciales).OrderBy(Function(i) i))
        Assert.Null(CLS_User_DAL.GetUsersByGroup("G9"))
    End Sub

    <Fact>
    Public Sub CorporateProjectsAreReadByIdAndKey()
        Dim Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO PROYECTOS (PROYECTO) VALUES ('P''X'); SELECT SCOPE_IDENTITY()", Minetra))
        ' While the flag is off, the overload without arguments returns Nothing, but the overload
        ' given a connection string still reads the rows.
        Assert.Null(CLS_Projects_DAL.GetProjects())
        Assert.Contains(CLS_Projects_DAL.GetProjects(Minetra).Rows.Cast(Of DataRow), Function(r) CInt(r("Proyecto_id")) = Id)
        ' GetProjectByClave also returns Nothing until the flag is on; the same call below finds
        ' the row.
        Assert.Null(CLS_Projects_DAL.GetProjectByClave("P'X"))
        Assert.Equal(CObj("P'X"), CLS_Projects_DAL.GetProject(Id).Rows(0)("PROYECTO"))
        Assert.Equal(CObj("P'X"), CLS_Projects_DAL.GetProject(Id, Minetra).Rows(0)("PROYECTO"))
        Assert.Null(CLS_Projects_DAL.GetProject(-1))
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        Try
            Assert.Contains(CLS_Projects_DAL.GetProjects().Rows.Cast(Of DataRow), Function(r) CInt(r("Proyecto_id")) = Id)
            Assert.Equal(CObj(Id), CLS_Projects_DAL.GetProjectByClave("P'X").Rows(0)("Proyecto_id"))
            Dim ByKey = CLS_Projects_DAL.GetProjectsDbMinetra("P'X")
            ' Rows.Find only works on a table with a primary key, so the result of
            ' GetProjectsDbMinetra must carry one on Proyecto_id.
            Assert.Equal(CObj(Id), ByKey.Rows.Find(Id)("Proyecto_id"))
            ' A key that is only a space returns Nothing.
            Assert.Null(CLS_Projects_DAL.GetProjectsDbMinetra(" "))
        Finally
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
        End Try
    End Sub
End Class
