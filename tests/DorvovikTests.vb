''' <summary>The Pass database's data layer, and its records in the Minetra database.</summary>
<Collection("server")>
Public Class DorvovikTests
    ''' <summary>
    ''' Pass connection string, read once per test instance; the raw queries below use it to check
    ''' what the data layer really wrote.
    ''' </summary>
    Private ReadOnly Pass As String = [GLOBAL].CONFIG.PassConnectionString
    ''' <summary>
    ''' Minetra connection string; only the super user test uses it, to read the license column that
    ''' the data layer writes there.
    ''' </summary>
    Private ReadOnly Minetra As String = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString

    ''' <summary>
    ''' Each machine key keeps one retry counter. It starts at zero for an unseen key, each increase
    ''' adds one, and a reset returns it to zero.
    ''' </summary>
    <Fact>
    Public Sub FailedLoginsAreCountedPerMachine()
        ' The lock table has to exist before any counter call. A key with no row reads as zero,
        ' not as an error.
        Assert.True(CLS_LockTable.ExitsTable())
        Assert.Equal(0, CLS_LockTable.GetLoginRetries("AA-01"))
        Assert.True(CLS_LockTable.IncreaseLoginRetries("AA-01", "O'Brien's PC"))
        Assert.True(CLS_LockTable.IncreaseLoginRetries("AA-01", "O'Brien's PC"))
        ' Two increases give 2, so each call adds one to the stored count instead of setting a
        ' fixed value.
        Assert.Equal(2, CLS_LockTable.GetLoginRetries("AA-01"))
        ' The second argument is empty here, unlike in the increases.
        Assert.True(CLS_LockTable.ResetLoginRetries("AA-01", ""))
        Assert.Equal(0, CLS_LockTable.GetLoginRetries("AA-01"))
        ' After a reset with empty info, the row still holds the description written by the
        ' increases, including its single quote. So the reset zeroes the count but keeps the row
        ' and its stored info.
        Assert.Equal(CObj("O'Brien's PC"), SqlHelper.ExecuteScalar("SELECT INFO_EQUIPO FROM LOCK_TABLE WHERE MAC_EQUIPO = 'AA-01'", Pass))
    End Sub

    ''' <summary>
    ''' Builds a message with every field that the saved-message checks read back: fixed sender
    ''' name, subject and place, a start one day before today, and read confirmation on. The type
    ''' defaults to normal, so only the flag test passes one. Status is left unset.
    ''' </summary>
    Private Shared Function NewMessage(Sender As Integer, Destination As Integer, Text As String, Optional Type As CLS_MessageInfo.eMessageType = CLS_MessageInfo.eMessageType.msgNormal) As CLS_MessageInfo
        Return New CLS_MessageInfo With {.SenderId = Sender, .DestinationId = Destination, .SenderName = "O'Brien", .Message = Text, .MessageType = Type,
                                         .Asunto = "Subject", .Ubicacion = "Room 1", .InitialDate = Today.AddDays(-1), .NeedReadConfirmation = True}
    End Function

    <Fact>
    Public Sub MessagesAreSavedSearchedMarkedAndDeleted()
        Dim Messages As New CLS_Message()
        ' 80 + 80 + 3 = 163 characters with a single quote inside. The equality check then shows
        ' the whole text comes back uncut and with the quote intact.
        Dim Text = New String("a"c, 80) & New String("b"c, 80) & "c'd"
        Dim Id = Messages.Insert(NewMessage(10, 11, Text))
        Dim Saved = Messages.GetMessage(Id)
        Assert.Equal({Text, "Subject", "Room 1", "O'Brien"}, {Saved.Message, Saved.Asunto, Saved.Ubicacion, Saved.SenderName})
        ' The helper never sets Status, yet the saved message reads as unread.
        Assert.Equal(CLS_MessageInfo.eStatus.NoLeido, Saved.Status)
        Assert.True(Saved.NeedReadConfirmation)

        Saved.Status = CLS_MessageInfo.eStatus.Leido
        Saved.Message = "short"
        ' Update returns the number of rows changed, 1 for one message.
        Assert.Equal(1, Messages.Update(Saved))
        Assert.Equal("short", Messages.GetMessage(Id).Message)
        ' FindBy uses only the criteria fields that are set: sender 10 and status read together
        ' find exactly this message.
        Assert.Equal(Id, Messages.FindBy(New CLS_MessageInfo With {.SenderId = 10, .Status = CLS_MessageInfo.eStatus.Leido}).Single().Id)
        ' Adding the flag type to sender 10 finds nothing, because the message is normal. So the
        ' criteria are combined, not alternatives, and a miss gives an empty collection rather
        ' than Nothing.
        Assert.Empty(Messages.FindBy(New CLS_MessageInfo With {.SenderId = 10, .MessageType = CLS_MessageInfo.eMessageType.msgFlag}))
        ' SetNotReaded returns the one changed row and flips the status back to unread.
        Assert.Equal(1, Messages.SetNotReaded(Id))
        Assert.Equal(CLS_MessageInfo.eStatus.NoLeido, Messages.GetMessage(Id).Status)
        Assert.Equal(1, Messages.Delete(Id))
        ' Once deleted, GetMessage returns Nothing instead of throwing.
        Assert.Null(Messages.GetMessage(Id))
        Messages.Insert(NewMessage(10, 11, "x"))
        ' After DeleteAllMessage, sender 10 has nothing left, including the message just inserted.
        Messages.DeleteAllMessage()
        Assert.Empty(Messages.FindBy(New CLS_MessageInfo With {.SenderId = 10}))
    End Sub

    <Fact>
    Public Sub InboxOutboxAndFlagsOfAUser()
        Dim Messages As New CLS_Message()
        Dim Normal = Messages.Insert(NewMessage(20, 21, "hello"))
        Dim Flag = Messages.Insert(NewMessage(20, 21, "call back", CLS_MessageInfo.eMessageType.msgFlag))
        ' Both counts are 1 although two items were sent: the new-message count leaves out the
        ' flag, and the flag count leaves out the normal message.
        Assert.Equal(1, Messages.GetNewMessageCount(21))
        Assert.Equal(1, Messages.GetNewFlagsCount(21))
        Assert.Equal(Flag, Messages.GetNewFlags(21).Single().Id)
        Assert.Equal(Flag, Messages.GetFlagsByUser(21).Single().Id)
        Assert.Equal(1, Messages.GetAllFlagsByUser(21).Rows.Count)
        Dim Inbox = Messages.GetAllMessageByUser(21)
        ' The inbox table holds only the normal message; the flag is listed by the flag methods
        ' instead.
        Assert.Equal(CObj(Normal), Inbox.Rows.Cast(Of DataRow).Single()("ID_MENSAJE"))
        ' For an unread message that needs confirmation, both columns come back as 1.
        Assert.Equal({1, 1}, {CInt(Inbox.Rows(0)("ES_NUEVO")), CInt(Inbox.Rows(0)("REQUIERE_CONFIRMACION"))})
        ' The outbox of sender 20 lists both items, flag included.
        Assert.Equal(2, Messages.GetAllSendedMessageByUser(20).Rows.Count)
        ' DeleteSendedMail takes the message out of the sender's outbox only. The recipient's
        ' inbox still has it afterwards.
        Assert.Equal(1, Messages.DeleteSendedMail(Normal))
        Assert.Equal(1, Messages.GetAllSendedMessageByUser(20).Rows.Count)
        Assert.Equal(1, Messages.GetAllMessageByUser(21).Rows.Count)
    End Sub

    <Fact>
    Public Sub PermissionDefinitionsAreSavedAndRead()
        Dim Permissions As New CLS_Permission()
        ' Insert returns the new permission's id, which the lookups below reuse.
        Dim Id = Permissions.Insert(New CLS_PermissionInfo With {.SystemId = 3, .Index = 1, .Description = "Open"})
        Assert.Equal("Open", Permissions.GetEntityObject(Id).Description)
        ' The same record can also be found by its system and index pair.
        Dim Permission = Permissions.GetEntityObject(3, 1)
        Assert.Equal(Id, Permission.Id)
        Permission.Description = "Open books"
        Assert.Equal(1, Permissions.Update(Permission))
        Assert.Equal("Open books", Permissions.GetEntityObject(Id).Description)
        ' A description with a single quote survives both insert and read.
        Assert.Equal("O'Brien's", Permissions.GetEntityObject(Permissions.Insert(New CLS_PermissionInfo With {.SystemId = 3, .Index = 2, .Description = "O'Brien's"})).Description)
        ' The update also has to carry a quoted value through.
        Permission.Description = "Open O'Brien's books"
        Permissions.Update(Permission)
        Assert.Equal("Open O'Brien's books", Permissions.GetEntityObject(Id).Description)
        ' An id with no row gives Nothing, while inserting Nothing throws.
        Assert.Null(Permissions.GetEntityObject(-1))
        Assert.Throws(Of Exception)(Function() Permissions.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub SystemPermissionIsCreatedOnceAndGrantedToTheDefaultUser()
        Dim Users As New CLS_User()
        ' Makes sure at least one user exists. The lowest user id is taken as the default user,
        ' and the grant check below looks for that id.
        Users.Insert(New CLS_UserInfo With {.Login = "first", .Initials = "FST"})
        Dim DefaultUser = CInt(SqlHelper.ExecuteScalar("SELECT MIN(ID_USUARIOS) FROM USUARIOS", Pass))
        Dim Permissions As New CLS_Permission()
        Dim Id = Permissions.CreateSystemPermission(4, 2, "Print", True)
        ' A second call with the same system and index returns the existing id. The count below
        ' confirms system 4 still has one permission row.
        Assert.Equal(Id, Permissions.CreateSystemPermission(4, 2, "Print", True))
        Assert.Equal("Print", Permissions.GetEntityObject(Id).Description)
        ' The call with True also wrote a grant row linking the new permission to the lowest user
        ' id.
        Assert.Equal(CObj(1), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM PERMISOS_USUARIO WHERE ID_PERMISO = " & Id & " AND ID_USUARIOS = " & DefaultUser, Pass))
        Assert.Equal(CObj(1), SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM PERMISOS WHERE ID_SISTEMA = 4", Pass))
        ' With system 0 and False the call returns 0 instead of an id.
        Assert.Equal(0, Permissions.CreateSystemPermission(0, 2, "Print", False))
    End Sub

    <Fact>
    Public Sub ProjectPermissionsOfAUserAreSavedAndRead()
        Dim Permits As New CLS_ProjectPermit()
        ' The second save names only index 2, yet the read keeps index 1 as true. So a save
        ' changes the indices it is given and leaves the others.
        Permits.SaveProjectPermitions("JPR", New Hashtable From {{1, True}, {2, False}})
        Permits.SaveProjectPermitions("JPR", New Hashtable From {{2, True}})
        Dim Read = Permits.GetProjectPermitions("JPR")
        Assert.Equal({True, True}, {CBool(Read(1)), CBool(Read(2))})
        ' Initials containing a single quote must work as a key on both save and read.
        Permits.SaveProjectPermitions("O'B", New Hashtable From {{3, True}})
        Assert.True(CBool(Permits.GetProjectPermitions("O'B")(3)))
        ' The Minetra read returns tuples of index as text, permitted flag and a third value. They
        ' are sorted by index so the comparison doesn't depend on row order.
        Assert.Equal({("1", True, 99), ("2", True, 99)}, Permits.GetProjectPermitionsDbMinetra("JPR").OrderBy(Function(p) p.PermisionIndex).ToArray())
        ' While the shared ConnectionExistsDbMinetra flag is FALSE this read returns no rows; with
        ' TRUE it returns the user's permission.
        Assert.Empty(Permits.GetProjectPermissions("JPR"))
        [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.TRUE
        Try
            Dim Permission = Permits.GetProjectPermissions("JPR").First()
            Assert.Equal({"JPR", "False"}, {Permission.Iniciales, Permission.Replicated.ToString})
            Assert.True(Permission.Permit)
        Finally
            ' The flag is global and the tests in the collection share it, so it is restored even
            ' when an assertion fails.
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.FALSE
        End Try
    End Sub

    <Fact>
    Public Sub ProjectPermissionsByGroupAndByProject()
        ' Seeds two group rows directly. The second has a NULL PERMITIDO, which the group read
        ' turns into False.
        SqlHelper.ExecuteNonQuery("INSERT INTO PERMISOS_PROYECTO_GRUPO (CLAVE_GRUPO, CLAVE_PROYECTO, INDICE, DESCRIPCION, PERMITIDO) VALUES ('G1', 'P1', 5, 'Export', 1), ('G1', 'P2', 6, 'Import', NULL)", Minetra)
        ' The group reads need a Minetra server name. It points at the test server and is cleared
        ' afterwards, because the configuration is shared.
        [GLOBAL].CONFIG_CORP.DbMinetraServer = [GLOBAL].CONFIG.Server
        Try
            Dim ByGroup = New CLS_ProjectPermitGroup().GetProjectPermissions("G1")
            Assert.Equal({True, False}, {CBool(ByGroup(5)), CBool(ByGroup(6))})
            ' By project, permissions are keyed by description, not by index.
            Assert.True(CBool(New CLS_ProjectPermitGroup().GetPermissionsByProject("P1")("Export")))
        Finally
            [GLOBAL].CONFIG_CORP.DbMinetraServer = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub GroupUserLinksLiveInTheDorvovikDatabase()
        Dim Links As New CLS_RelGroupUser()
        Links.Insert(New CLS_RelGroupUserInfo With {.CreateDate = New Date(2026, 3, 5), .CreateUser = 1, .GroupId = 7, .UserId = 70, .Status = CLS_RelGroupUserInfo.eStatus.Active})
        ' The second link has no status and carries a license, which the raw query below finds in
        ' the LICENSE column with its quote intact.
        Links.Insert(New CLS_RelGroupUserInfo With {.CreateDate = New Date(2026, 3, 5), .CreateUser = 1, .GroupId = 7, .UserId = 71}, "LIC'1")
        Dim Link = Links.FindBy(New CLS_RelGroupUserInfo With {.UserId = 70}).Single()
        ' The creation date round-trips exactly.
        Assert.Equal(New Date(2026, 3, 5), Link.CreateDate)
        Assert.Equal(CLS_RelGroupUserInfo.eStatus.Active, Link.Status)
        Link.GroupId = 8
        Links.Update(Link)
        ' GetEntityObject takes an Integer, so the link's Id is converted first.
        Assert.Equal(8, Links.GetEntityObject(CInt(Link.Id)).GroupId)
        ' Both links share creator 1, so that search returns two.
        Assert.Equal(2, Links.FindBy(New CLS_RelGroupUserInfo With {.CreateUser = 1}).Count)
        Assert.Equal(CObj("LIC'1"), SqlHelper.ExecuteScalar("SELECT LICENSE FROM REL_GROUP_USER WHERE USER_ID = 71", Pass))
        ' Unlike the message search, a FindBy here with no match returns Nothing, not an empty
        ' list.
        Assert.Null(Links.FindBy(New CLS_RelGroupUserInfo With {.UserId = 999}))
    End Sub

    <Fact>
    Public Sub SuperUsersKeepTheirEncodedPasswords()
        Dim Supers As New CLS_SuperUser()
        ' The hours use a placeholder day, and only the time of day is compared after saving.
        Dim User As New CLS_SuperUserInfo With {.Login = "root", .Initials = "RT", .Name = "O'Brien", .Password = "s3cret", .Level = 9,
                                                .InitialHour = New Date(1900, 1, 1, 8, 0, 0), .FinalHour = New Date(1900, 1, 1, 17, 30, 0), .UseMail = True}
        ' Insert returns the new id and writes the license into the Minetra table, checked below
        ' through the licencia column.
        User.Id = Supers.Insert(User, "LIC-1")
        Assert.True(User.Id > 0)
        Dim Saved = Supers.FindBy(New CLS_SuperUserInfo With {.Login = "root"}).Single()
        ' The password reads back as the text given, and the end hour survives down to the minute.
        Assert.Equal({"s3cret", "O'Brien", "17:30"}, {Saved.Password, Saved.Name, Saved.FinalHour.ToString("HH:mm")})
        Assert.True(Saved.UseMail)
        Assert.Equal(CObj("LIC-1"), SqlHelper.ExecuteScalar("SELECT licencia FROM TuserSuper WHERE id_user = " & User.Id, Minetra))
        Saved.Name = "Root user"
        Assert.Equal(1, Supers.Update(Saved))
        Assert.Equal("Root user", Supers.FindBy(New CLS_SuperUserInfo With {.Id = User.Id}).Single().Name)
        ' A later insert gets a larger id, and its password also reads back unchanged.
        Assert.True(Supers.Insert(New CLS_SuperUserInfo With {.Login = "aes", .Password = "x"}) > User.Id)
        Assert.Equal("x", Supers.FindBy(New CLS_SuperUserInfo With {.Login = "aes"}).Single().Password)
    End Sub

    <Fact>
    Public Sub SystemRecordsAreSavedAndRead()
        Dim Systems As New CLS_System()
        Dim Id = Systems.Insert(New CLS_SystemInfo With {.Code = "7", .Description = "O'Brien's system", .WorkingPath = "C:\Work"})
        Assert.Equal("O'Brien's system", Systems.GetEntityObject(Id).Description)
        ' The code is a string overload; the integer overload looks records up by id.
        Dim System = Systems.GetEntityObject("7")
        Assert.Equal(Id, System.Id)
        System.WorkingPath = "D:\Work"
        Assert.Equal(1, Systems.Update(System))
        Assert.Equal("D:\Work", Systems.GetEntityObject(Id).WorkingPath)
        ' An unknown id gives Nothing, while inserting Nothing throws.
        Assert.Null(Systems.GetEntityObject(-1))
        Assert.Throws(Of Exception)(Function() Systems.Insert(Nothing))
    End Sub

    <Fact>
    Public Sub PassUsersAreSavedSearchedAndListed()
        Dim Users As New CLS_User()
        Dim Id = Users.Insert(New CLS_UserInfo With {.Login = "jdoe", .Initials = "JD", .Name = "O'Doe", .Password = "pw", .Level = 2, .UseMail = True,
                                                     .FinalHour = New Date(1900, 1, 1, 18, 0, 0)})
        Dim Saved = Users.GetEntityObject(Id)
        Assert.Equal({"jdoe", "O'Doe", "pw", "18:00"}, {Saved.Login, Saved.Name, Saved.Password, Saved.FinalHour.ToString("HH:mm")})
        Assert.True(Saved.UseMail)
        Saved.Email = "jd@example.com"
        Assert.Equal(1, Users.Update(Saved))
        Assert.Equal("jd@example.com", Users.GetEntityObject("jdoe").Email)
        ' Searching by initials plus level, or by login plus password, finds the one user.
        Assert.Equal(Id, Users.FindBy(New CLS_UserInfo With {.Initials = "JD", .Level = 2}).Single().Id)
        Assert.Equal(Id, Users.FindBy(New CLS_UserInfo With {.Login = "jdoe", .Password = "pw"}).Single().Id)
        ' An empty criteria object matches every user, this one included.
        Assert.Contains(Users.FindBy(New CLS_UserInfo), Function(u) u.Id = Id)
        ' The help table shows the login in its USUARIO column.
        Assert.Contains(Users.GetSimpleHelpTable().Rows.Cast(Of DataRow), Function(r) "jdoe".Equals(r("USUARIO")))
        Assert.Null(Users.GetEntityObject(-1))
    End Sub
End Class
