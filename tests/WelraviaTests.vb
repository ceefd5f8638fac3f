''' <summary>The Welravia jobs (WEL-*) against the SQL Server stand-in, on the Welravia, Pass and Minetra databases of the fixture.</summary>
<Collection("server")>
Public Class WelraviaTests
    Private ReadOnly Wel As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.WelraviaConnectionString

    Public Sub New(fixture As ServerFixture)
    End Sub

    Private Function Scalar(Sql As String, Optional Cnn As String = Nothing) As Object
        Return SqlHelper.ExecuteScalar(Sql, If(Cnn, Wel))
    End Function

    <Fact>
    Public Sub ConfigurationRecordKeepsItsDataAndImages()
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99", Wel)
        Dim Config As New CLS_CONFIG99()
        Assert.Null(Config.GetConfig())
        Config.Insert(New CLS_WelraviaConfigurationInfo With {.ClientName = "Acme", .SmtpServer = "smtp.local", .SmtpPort = 25, .SmtpSSL = True, .OptionTypeId = 1,
                      .BackupFrecuency = 7, .UserName = "ana", .ApiKey = "k-123", .Image = {1, 2, 3}, .LogoFileData = {9, 8}})
        Dim Info = Config.GetConfig("nobody")
        Assert.Equal({"Acme", "smtp.local", "default", "k-123"}, {Info.ClientName, Info.SmtpServer, Info.Theme, Info.ApiKey})
        Assert.True(Info.SmtpSSL)
        Assert.Equal(New Byte() {1, 2, 3}, Config.GetImageData())
        Assert.Equal(New Byte() {9, 8}, Config.GetLogoFileData())
        Info.ClientName = "Acme Ltd"
        Info.SmtpSSL = False
        Config.Update(Info)
        Info = Config.GetConfig("ana")
        Assert.Equal("Acme Ltd", Info.ClientName)
        Assert.False(Info.SmtpSSL)
        Assert.Equal(New Byte() {9, 8}, Config.GetLogoFileData())

        Dim Minetra = LORVAVEX.PROCNASA.[GLOBAL].CONFIG_CORP.DbMinetraConnectionString
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99; INSERT INTO CONFIG99 (SmtpServer, SmtpPort, SmtpPass) VALUES ('mail.corp', 587, '" & LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Encrypt("pw") & "')", Minetra)
        Dim Corp = Config.GetConfigDbMinetra()
        Assert.Equal({"mail.corp", "pw"}, {Corp.SmtpServer, Corp.SmtpPass})
        Assert.Equal(587, Corp.SmtpPort)
    End Sub

    <Fact>
    Public Sub TrainingModeAndOptionTypeSwitch()
        SqlHelper.ExecuteNonQuery("DELETE FROM CONFIG99; INSERT INTO CONFIG99 (OptionTypeId, IsTraining) VALUES (1, 0)", Wel)
        Dim Config As New CLS_CONFIG99()
        Assert.Equal(1, Config.GetOptionType())
        Config.UpdateOptionTypeId()
        Assert.Equal(2, Config.GetOptionType())
        Config.UpdateTrainingProject(42)
        Assert.Equal(CObj(42), Scalar("SELECT LastProductionProjectId FROM CONFIG99 WHERE IsTraining = 1"))
    End Sub

    <Fact>
    Public Sub ProductVersionRowIsReadAndUpdated()
        SqlHelper.ExecuteNonQuery("DELETE FROM PRODUCTINFO", Wel)
        Dim Product As New Welravia.DataLayer.CLS_ProductInfo()
        Assert.Equal("", Product.GetEntityObject().WelraviaVersion)
        Product.Insert(New Welravia.EntityObjects.CLS_ProductInfo With {.WelraviaVersion = "1.0"})
        Dim Info = Product.GetEntityObject()
        Assert.Equal("1.0", Info.WelraviaVersion)
        Info.WelraviaVersion = "2.0"
        Product.Update(Info)
        Assert.Equal("2.0", Product.GetEntityObject().WelraviaVersion)
    End Sub

    <Fact>
    Public Sub OptionTypesThroughTheirProcedure()
        Dim Types As New CLS_EXEC02()
        Dim Id = CInt(Types.Insert(New CLS_OptionTypeInfo With {.OptionType = "Report's", .Path = "c:\r.exe", .Icon = "r.ico"}))
        Assert.Equal(Id, CInt(Types.GetId("Report's")))
        Assert.Equal("c:\r.exe", Types.GetEntityObject(Id).Path)
        Types.Update(New CLS_OptionTypeInfo With {.Id = Id, .OptionType = "Report's", .Path = "d:\r.exe", .Icon = "r.ico"})
        Assert.Equal("d:\r.exe", Types.GetEntityObject("Report's").Path)
        Assert.Equal(Id, Types.FindBy(New CLS_OptionTypeInfo With {.Path = "d:\r.exe"}).Single().Id)
        Assert.Contains(Types.GetOptionTypeTable().Rows.Cast(Of DataRow), Function(r) CInt(r("ID")) = Id)
        Types.Delete(New CLS_OptionTypeInfo With {.Id = Id})
        Assert.Equal("", Types.GetEntityObject(Id).OptionType)
        Assert.Null(Types.FindBy(New CLS_OptionTypeInfo With {.Path = "d:\r.exe"}))
    End Sub

    <Fact>
    Public Sub AuditEntriesAreWrittenAndReported()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora", Wel)
        SqlHelper.ExecuteNonQuery("INSERT INTO usuarios (Nombre, Puesto, UserName) VALUES ('Ana Ruiz', 'Clerk', 'ana')", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString)
        Dim UserId = CInt(Scalar("SELECT MAX(ID) FROM usuarios", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.PassConnectionString))
        Dim Log As New CLS_Bitacora()
        Dim First = Log.PushBitacora(UserId, CType(3, CLS_BitacoraInfo.eType), "O'Neil logged in", "PC-1")
        Dim Second = Log.PushBitacora(New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.ID = UserId, .Iniciales = "AR", .Nombre = "Ana"}, CType(4, CLS_BitacoraInfo.eType),
                                      "saved", "PC-1", "Sales", "Invoices", CType(2, CLS_OptionTypeInfo.eMinetraElement), "1.0")
        Assert.True(First > 0 AndAlso Second > First)

        Dim Report = Log.GetSimpleReport(Today, Today)
        Assert.Equal(2, Report.Rows.Count)
        Assert.Equal(CObj("Ana Ruiz"), Report.Rows(0)("Nombre"))
        Assert.Equal(0, Log.GetSimpleReport(Today, Today, "0").Rows.Count)
        Assert.Equal(2, Log.GetSimpleReport(Today.AddDays(-1), Today, UserId.ToString()).Rows.Count)
        Assert.Equal(0, Log.GetSimpleReport(Today.AddDays(1), Today.AddDays(2)).Rows.Count)
        Assert.True(Log.ExisteEnBitacora(Today, Today, CType(3, CLS_BitacoraInfo.eType)))
        Assert.False(Log.ExisteEnBitacora(Today, Today, CType(5, CLS_BitacoraInfo.eType)))
        Dim Entry = Log.GetBitacora(Today, Today, CType(4, CLS_BitacoraInfo.eType), "sav").Single()
        Assert.Equal({"Sales", "Invoices", "AR", "Ana", "1.0"}, {Entry.ModuBita, Entry.FormBita, Entry.UsriniBita, Entry.UsrNameBita, Entry.Version})
        Assert.Equal(Today, Entry.CreationDate.Date)
        Assert.Null(Log.GetBitacora(Today, Today, CType(3, CLS_BitacoraInfo.eType), "nothing like it"))
    End Sub

    <Fact>
    Public Sub AuditLogSpaceAndPurge()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora; DELETE FROM CatBita; INSERT INTO CatBita (LogType) VALUES (9)", Wel)
        SqlHelper.ExecuteNonQuery("INSERT INTO bitacora (CreationDate, LogType, LogMessage, Enviado) VALUES (GETDATE() - 40, 1, 'old sent', 1), (GETDATE() - 40, 1, 'old unsent', 0), (GETDATE() - 40, 9, 'kept type', 1), (GETDATE(), 1, 'new', 1)", Wel)
        Dim Log As New CLS_Bitacora()
        Assert.True(Log.SpaceUsed(30) >= 0)
        Assert.True(Log.CleanBitacora(30))
        Assert.Equal(CObj(3), Scalar("SELECT COUNT(*) FROM bitacora"))
        Assert.Equal(CObj(0), Scalar("SELECT COUNT(*) FROM bitacora WHERE LogMessage = 'old sent'"))
        Assert.False(Log.CleanBitacora(30))
    End Sub

    <Fact>
    Public Sub StatisticsSendingCycle()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora", Wel)
        SqlHelper.ExecuteNonQuery("INSERT INTO bitacora (CreationDate, LogType, LogMessage, Enviado, SendAttempts) VALUES (GETDATE() - 1, 1, 'a', 0, 0), (GETDATE() - 1, 7, 'b', 0, 6), (GETDATE() - 1, 2, 'c', 1, 0)", Wel)
        Dim Log As New CLS_Bitacora()
        Dim Top = Log.GetTopBitacora()
        Assert.Equal(3, Top.Rows.Count)
        Dim Sent = SqlHelper.ExecuteDatatable("SELECT Id, Enviado FROM bitacora WHERE LogMessage = 'a'", Wel)
        Sent.Rows(0)("Enviado") = True
        Log.UpdateSentAttempt(Sent)
        Assert.Equal(CObj(1), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'a' AND Enviado = 1"))
        Assert.False(Log.VerifySendingStatistics())
        Assert.Equal(CObj(0), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'b'"))
        SqlHelper.ExecuteNonQuery("UPDATE bitacora SET SendAttempts = 5 WHERE LogMessage = 'b'", Wel)
        Log.ResetSendingStatistics()
        Assert.Equal(CObj(0), Scalar("SELECT SendAttempts FROM bitacora WHERE LogMessage = 'b'"))
        Log.CleanSent()
        Assert.Equal(CObj(1), Scalar("SELECT COUNT(*) FROM bitacora WHERE Enviado = 0"))
    End Sub

    <Fact>
    Public Sub SyncWithTheCentralStore()
        SqlHelper.ExecuteNonQuery("DELETE FROM bitacora; INSERT INTO bitacora (CreationDate, LogType, LogMessage) VALUES (GETDATE(), 1, 'x'), (GETDATE(), 1, 'y')", Wel)
        Dim Log As New CLS_Bitacora()
        Dim Pending = Log.GetSCCBitacora(Wel)
        Assert.Equal(2, Pending.Rows.Count)
        Assert.True(Log.UpdateSCCBitacora(CInt(Pending.Rows(0)("Id")), Wel))
        Assert.False(Log.UpdateSCCBitacora(-1, Wel))
        Assert.Equal(1, Log.GetSCCBitacora(Wel).Rows.Count)
    End Sub
End Class
