''' <summary>The Front general configuration and the CRM hotel books.</summary>
<Collection("server")>
Public Class FrontCrmTests
    ''' <summary>
    ''' xUnit passes the shared server fixture through this constructor; the body needs nothing from
    ''' it.
    ''' </summary>
    Public Sub New(fixture As ServerFixture)
    End Sub

    <Fact>
    Public Sub FrontConfigurationIsOneRecordOfItsBook()
        ' Clearing the table first makes GetEntityObject see no record. It then returns an object
        ' with Id 0 rather than Nothing, which the next assertion relies on.
        SqlHelper.ExecuteNonQuery("DELETE FROM iFrontGeneralConfig", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
        Dim Config = Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject()
        Assert.Equal(0, Config.Id)
        Config.TabConfBookId = 12
        Config.FR240010BookId = 13
        ' The id from Insert is kept on the object, so the Update below changes that same record.
        Config.Id = Front.DataLayer.CLS_GeneralConfigDAL.Insert(Config)
        Config.Tab_EstBookId = 14
        Assert.Equal(1, Front.DataLayer.CLS_GeneralConfigDAL.Update(Config))
        Dim Saved = Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject()
        ' Tabcia73BookId was never set, so it reads 0; the other three book ids round-trip.
        Assert.Equal({Config.Id, 12, 13, 14, 0}, {Saved.Id, Saved.TabConfBookId, Saved.FR240010BookId, Saved.Tab_EstBookId, Saved.Tabcia73BookId})
        Assert.Throws(Of Exception)(Function() Front.DataLayer.CLS_GeneralConfigDAL.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub HotelsAreSavedSearchedAndListed()
        ' The code contains a single quote and is used as a search key below.
        Dim Hotel As New CLS_HotelInfo With {.Code = "H'1", .Name = "Sea view", .Description = "By the sea", .Server = "srv1", .Port = "1433", .StatType = "A", .EmailHotelAdministrator = "a@h.com"}
        Hotel.Id = CLS_HotelDAL.Insert(Hotel)
        CLS_HotelDAL.Insert(New CLS_HotelInfo With {.Code = "H2", .Name = "Hill top"})
        ' Code plus port together find the one hotel.
        Dim Found = CLS_HotelDAL.FindBy(New CLS_HotelInfo With {.Code = "H'1", .Port = "1433"}).Single()
        Assert.Equal({Hotel.Id.ToString, "Sea view", "srv1", "1433", "a@h.com"}, {Found.Id.ToString, Found.Name, Found.Server, Found.Port, Found.EmailHotelAdministrator})
        Found.Name = "Sea view inn"
        Assert.Equal(1, CLS_HotelDAL.Update(Found))
        Assert.Equal("Sea view inn", CLS_HotelDAL.FindBy(New CLS_HotelInfo With {.Id = Hotel.Id}).Single().Name)
        ' Empty criteria return every hotel; the count of 2 means only these two exist at this
        ' point.
        Assert.Equal(2, CLS_HotelDAL.FindBy(New CLS_HotelInfo).Count)
        ' No match gives Nothing rather than an empty list.
        Assert.Null(CLS_HotelDAL.FindBy(New CLS_HotelInfo With {.Server = "none"}))
        Assert.Contains(CLS_HotelDAL.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) CStr(r("Name")) = "Hill top")
        ' Updating a blank info with no id throws rather than returning 0.
        Assert.Throws(Of Exception)(Function() CLS_HotelDAL.Update(New CLS_HotelInfo))
    End Sub

    <Fact>
    Public Sub HotelCompanyLinksAreSavedAndSearched()
        Dim Link As New CLS_HotelCompanyRelationInfo With {.CompanyId = 4, .HotelId = 9, .CompanyCode = "C'4"}
        ' Insert returns the link id, kept to compare with later searches.
        Link.Id = CLS_HotelCompanyRelationDAL.Insert(Link)
        Dim Found = CLS_HotelCompanyRelationDAL.FindBy(New CLS_HotelCompanyRelationInfo With {.HotelId = 9}).Single()
        Assert.Equal({Link.Id, 4, 9}, {Found.Id, Found.CompanyId, Found.HotelId})
        Found.CompanyCode = "C5"
        Assert.Equal(1, CLS_HotelCompanyRelationDAL.Update(Found))
        ' The search by the new company code finds the same link, so Update changed it in place.
        Assert.Equal(Link.Id, CLS_HotelCompanyRelationDAL.FindBy(New CLS_HotelCompanyRelationInfo With {.CompanyCode = "C5"}).Single().Id)
        ' A company with no links gives Nothing.
        Assert.Null(CLS_HotelCompanyRelationDAL.FindBy(New CLS_HotelCompanyRelationInfo With {.CompanyId = 99}))
    End Sub
End Class
