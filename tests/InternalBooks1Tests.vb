''' <summary>Internal books, part 1 (IB-1 … IB-27): each book's records through its DAL, against the eBook and Minetra databases.</summary>
<Collection("server")>
Public Class InternalBooks1Tests
    Private ReadOnly Cnn As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

    Public Sub New(fixture As ServerFixture)
    End Sub

    <Fact>
    Public Sub AccountingSystemsAreSavedFoundByCodeAndDeleted()
        Dim Systems As New CLS_AccountingSystemDAL()
        Dim Id = Systems.Insert(New CLS_AccountingSystemInfo With {.Clave = "CONT'1", .Nombre = "Main", .IdBookPolizas = 4, .EsEmpresaConsolidadora = True})
        Dim Saved = Systems.GetEntityObjects("CONT'1")
        Assert.Equal(Id, Saved.Id)
        Assert.Equal(4, Saved.IdBookPolizas)
        Assert.True(Saved.EsEmpresaConsolidadora)
        Saved.Nombre = "Consolidated"
        Assert.Equal(1, Systems.Update(Saved))
        Assert.Equal("Consolidated", Systems.GetEntityObjects(Id).Nombre)
        Assert.Contains(Systems.GetEntityObjects(), Function(s) s.Id = Id)
        Assert.Equal(CObj(Id), Systems.GetSimpleHelpTable().Select("Clave = 'CONT''1'")(0)("id"))
        Assert.True(Systems.VerifyCodeField("cont'1"))
        Assert.False(Systems.VerifyCodeField("NONE"))
        Systems.Delete(Id)
        Assert.Null(Systems.GetEntityObjects(Id))
        Assert.Null(Systems.GetEntityObjects(""))
    End Sub

    <Fact>
    Public Sub ActiveUserSessionsAreRecordedAndRemovedByUser()
        Dim Sessions As New eBook.DataLayer.InternalBooks.CLS_ActiveUsersDAL()
        Dim Id = Sessions.Insert(New CLS_ActiveUsersEntity With {.UsuarioActivo = "O'Neil", .FechaDeInicio = New Date(2026, 3, 4, 10, 30, 0), .Seccion = "Sales", .IdCaptura = 12})
        Dim Saved = Sessions.GetEntityObjects(Id)
        Assert.Equal({"O'Neil", "Sales"}, {Saved.UsuarioActivo, Saved.Seccion})
        Assert.Equal(New Date(2026, 3, 4, 10, 30, 0), Saved.FechaDeInicio)
        Saved.Seccion = "Purchases"
        Assert.Equal(1, Sessions.Update(Saved))
        Assert.Equal("Purchases", Sessions.GetEntityObjects().Single(Function(s) s.Id = Id).Seccion)
        Assert.Equal(1, Sessions.GetSimpleHelpTable().Select("UsuarioActivo = 'O''Neil'").Length)
        Sessions.Delete("O'Neil")
        Assert.Null(Sessions.GetEntityObjects(Id))
    End Sub

    <Fact>
    Public Sub AlertDefinitionsAreSavedUnderTheirBookName()
        Dim Alerts As New CLS_AlertasConfigDAL()
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "Late", .Valor = "3", .Activo = True, .IdProceso = 5})
        Dim Id = Alerts.GetId("Late")
        Dim Saved = Alerts.GetEntityObject(Id)
        Assert.Equal({"Late", "3"}, {Saved.Titulo, Saved.Valor})
        Assert.True(Saved.Activo)
        Saved.Valor = "4"
        Assert.Equal(1, Alerts.Update(Saved))
        Assert.Equal("4", Alerts.GetEntityObject("Late").Valor)
        Assert.Equal(CObj(Id), Alerts.GetSimpleHelpTable().Rows(0)("Id"))
        Alerts.Delete(Id)
        Assert.Null(Alerts.GetEntityObject(Id))
        Assert.Throws(Of Exception)(Function() Alerts.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub ActiveAndNewAlertsAreListed()
        Dim Alerts As New CLS_AlertasConfigDAL()
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "On", .Activo = True})
        Alerts.Insert(New CLS_AlertasConfigInfo With {.Titulo = "Off", .Activo = False})
        Assert.Equal({"On"}, Alerts.GetActiveAlerts().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Titulo"))).Where(Function(t) t = "On" OrElse t = "Off"))
        Assert.Contains(Alerts.VerifyNewAlerts(), Function(a) a.Titulo = "Off" AndAlso Not a.Activo)
    End Sub

    <Fact>
    Public Sub YearsAndDashboardHelpRowsAreRead()
        SQLDisconectedSchema.ExecuteNonQuery("INSERT INTO Anios (Anio) VALUES (2026), (2024); INSERT INTO AyudaTablerosCrystal (Filtro, cod_eva, Clave) VALUES (1, 'TABLEROS', 'A'), (1, 'OTHER', 'B'), (2, 'TABLEROS', 'C')", Cnn)
        Assert.Equal({2024, 2026}, CLS_AniosDAL.GetSimpleHelpTable().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Anio"))))
        Assert.Equal({"A"}, CLS_AyudaTableroslCrystalDAL.GetSimpleHelpTable(1).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Clave"))))
    End Sub
End Class
