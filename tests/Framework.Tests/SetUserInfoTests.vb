Imports Jalnorex.EpapCloud.EpapWebapi.Model

Public Class SetUserInfoTests

    Private ReadOnly db As New LoginDatabase()
    ''' <summary>
    ''' The group model passed to SetUserInfo; Licensed adds the incoming users to it.
    ''' </summary>
    Private ReadOnly group As New LoginGroupModel()

    Public Sub New()
        ' The logged-in user "keep" and its password show up later in USR_HIROBALOGIN and in
        ' UpdateUserID.
        db.User.User.UserID = "keep"
        db.User.User.Password = "pw!"
        db.User.User.GroupKbn = "0"
    End Sub

    ''' <summary>
    ''' The user is given its ID as both of its names and is added to the group; it is returned so
    ''' that a test can change more fields.
    ''' </summary>
    Private Function Licensed(ByVal userID As String, ByVal internalID As Integer, Optional ByVal represent As Boolean = False,
                              Optional ByVal representPermission As Boolean = False, Optional ByVal komonsaki As Boolean = False) As UserModel
        Dim user As New UserModel With {.UserID = userID, .InternalID = internalID, .UserName = userID, .UserNameRyakusyo = userID, .KeiriSystemKbn = "0",
                                        .Represent = represent, .RepresentPermission = representPermission, .KomonsakiUserKbn = komonsaki}
        group.Users.Add(user)
        Return user
    End Function

    Private Function Values(ByVal sql As String) As String()
        ' Each row becomes one comma-joined string with dates as yyyy-MM-dd, e.g.
        ' "S3,,0,1900-01-01".
        Return db.Rows(sql).Select(Function(r) String.Join(",", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), v.ToString())))).ToArray()
    End Function

    ''' <summary>
    ''' Gives the user one row in each of five tables that hang off a user.
    ''' </summary>
    Private Sub Seed(ByVal userID As String)
        db.Run("INSERT INTO MSG_INFOUSER (JimushoID, InfoID, UserID) VALUES ('J001', 1, @U)", "@U", userID)
        db.Run("INSERT INTO CMM_SIDEMENUINFO (JimushoID, UserID, MenuID) VALUES ('J001', @U, 'M1')", "@U", userID)
        db.Run("INSERT INTO PRT_ITEMSETTING (JimushoID, UserID, FormID) VALUES ('J001', @U, 'F1')", "@U", userID)
        db.Run("INSERT INTO USR_SUBSYSTEMPERMISSION (JimushoID, UserID, SubSystemID) VALUES ('J001', @U, 'S9')", "@U", userID)
        db.Run("INSERT INTO USR_PERMISSION (JimushoID, UserID) VALUES ('J001', @U)", "@U", userID)
    End Sub

    ''' <summary>
    ''' Returns one "table tag,UserID" string for each related row, sorted by tag and then by user.
    ''' </summary>
    Private Function RelatedRows() As String()
        Return Values("SELECT 'msg', UserID FROM MSG_INFOUSER UNION ALL SELECT 'menu', UserID FROM CMM_SIDEMENUINFO UNION ALL " &
                      "SELECT 'print', UserID FROM PRT_ITEMSETTING UNION ALL SELECT 'sub', UserID FROM USR_SUBSYSTEMPERMISSION WHERE SubSystemID = 'S9' " &
                      "UNION ALL SELECT 'perm', UserID FROM USR_PERMISSION ORDER BY 1, 2")
    End Function

    <Fact>
    Public Sub SetUserInfo_SyncsUsersAndLicences_OnFirstLogin()
        ' Local users keep, old2, gone and busy have internal IDs 1 to 4.
        db.AddUser("keep", "x", internalID:=1)
        db.AddUser("old2", "x", internalID:=2)
        db.AddUser("gone", "x", internalID:=3)
        db.AddUser("busy", "x", internalID:=4)
        Seed("old2")
        Seed("gone")
        ' busy holds a live login, so it is not in the incoming list but must survive the sync.
        db.Run("INSERT INTO LoginUser (JimushoID, TerminalGuid, UserID, LoginTime, PollingTime) VALUES ('J001', 'g', 'busy', @T, @T)", "@T", DateTime.Now)
        db.Run("INSERT INTO SYS_SYSTEMCONTROL (JimushoID, SubSystemID, LicenseCount) VALUES ('J001', 'S1', 5), ('J001', 'S3', 2)")
        db.Run("INSERT INTO OPT_LICENCE (JimushoID, OptionKbn, SubSystemID, OptionLicenseID) VALUES ('J001', '1', 'S1', 'OLD')")

        Licensed("keep", 1, represent:=True)
        ' new2 arrives with old2's internal ID 2, while gone (3) does not arrive at all.
        Licensed("new2", 2)
        With Licensed("add5", 5, komonsaki:=True)
            .UserName = "顧問先ユーザー山田太郎様の事務所担当"          ' 36 bytes: cut to 30
            .UserNameRyakusyo = "abc山田太郎"                            ' 11 bytes: 郎 would straddle byte 10
            .KomonsakiPermissionFlg = True
        End With
        group.IsFirstLogin = True
        With group.License
            .SystemControls.Add(New SystemControlModel With {.SubSystemID = "S1", .SubSystemName = "給与", .LicenseCount = 2, .StartDate = #2026-01-01#, .EndDate = #2027-12-31#})
            .SystemControls.Add(New SystemControlModel With {.SubSystemID = "S2", .SubSystemName = "会計", .LicenseCount = 1, .StartDate = #2026-01-01#, .EndDate = #2027-12-31#})
            .OptionLicenses.Add(New OptionLicenseModel With {.SubSystemID = "S1", .OptionLicenseID = "O1", .OptionLicenseName = "電子申告", .StartDate = #2026-04-01#, .EndDate = #2027-03-31#})
            .NkyuyoSystemKbn = "01" : .KomonsakiLicenseCount = 3 : .KomonsakiLicenseStartDate = #2026-01-01# : .KomonsakiLicenseEndDate = #2026-12-31#
            .SystemKbn = "10" : .SystemName = "自社" : .Option1 = True : .Option1EndDate = #2027-01-31#
        End With

        db.Logic.SetUserInfo(db.User, group)

        ' new2 replaces old2, gone is deleted, busy stays with its empty short name, and the names
        ' are cut by bytes: 15 double-byte characters fill 30 bytes, and "abc山田太" is 9 bytes
        ' because the next character would need bytes 10 and 11.
        Assert.Equal({"add5,顧問先ユーザー山田太郎様の事務,abc山田太,5", "busy,busy,,4", "keep,keep,keep,1", "new2,new2,new2,2"},
                     Values("SELECT UserID, UserName, UserNameRyakusyo, InternalID FROM USR_USER ORDER BY UserID"))
        ' old2's related rows now belong to new2, gone's rows are gone, and add5 gets only a
        ' permission row.
        Assert.Equal({"menu,new2", "msg,new2", "perm,add5", "perm,new2", "print,new2", "sub,new2"}, RelatedRows())
        ' add5's client permission comes from KomonsakiPermissionFlg; its function permission
        ' stays off.
        Assert.Equal({"add5,1,0"}, Values("SELECT UserID, KomonsakiPermission, FuncPermission FROM USR_PERMISSION WHERE UserID = 'add5'").Select(Function(v) v.Replace("True", "1").Replace("False", "0")))
        ' Of the users synced, only add5 gets a USR_SUPPLYORDER row.
        Assert.Equal({"add5"}, Values("SELECT UserID FROM USR_SUPPLYORDER"))
        ' On a first login, the logged-in user's own ID and password are stored in
        ' USR_HIROBALOGIN.
        Assert.Equal({"keep,1,keep,pw!"}, Values("SELECT UserID, HirobaMemberSetting, HirobaUserID, HirobaPassword FROM USR_HIROBALOGIN"))
        ' S1 and S2 take the licence values; S3 is still present with count 0, an empty name and a
        ' 1900-01-01 start.
        Assert.Equal({"S1,給与,2,2026-01-01", "S2,会計,1,2026-01-01", "S3,,0,1900-01-01"},
                     Values("SELECT SubSystemID, SubSystemName, LicenseCount, StartDate FROM SYS_SYSTEMCONTROL ORDER BY SubSystemID"))
        Assert.Equal({"01,3,2026-12-31"}, Values("SELECT NkyuyoSystemKbn, KomonsakiLicenseCount, KomonsakiLicenseEndDate FROM Systeminfo"))
        ' The local option "OLD" is replaced by the licence's options, and each one is stamped
        ' with the logged-in user.
        Assert.Equal({"O1,電子申告,keep"}, Values("SELECT OptionLicenseID, OptionLicenseName, UpdateUserID FROM OPT_LICENCE"))
        ' Option2 was not set, so it is stored as False.
        Assert.Equal({"10,自社,True,2027-01-31,False"}, Values("SELECT SystemKbn, SystemName, Option1, Option1EndDate, Option2 FROM SYS_ZAISYSTEMINFO"))
        ' After the sync, the represent user keep holds permissions for S1 and S3.
        Assert.Equal({"keep,S1", "keep,S3"}, Values("SELECT UserID, SubSystemID FROM USR_SUBSYSTEMPERMISSION WHERE SubSystemID <> 'S9' ORDER BY SubSystemID"))
    End Sub

    <Fact>
    Public Sub DroppedLicences_TakePermissionsFromTheLowestLevelUsersFirst()
        ' S1 drops from 5 licences to 2, and S2 is not in the incoming licence at all.
        db.Run("INSERT INTO SYS_SYSTEMCONTROL (JimushoID, SubSystemID, LicenseCount) VALUES ('J001', 'S1', 5), ('J001', 'S2', 2)")
        For Each id In {"rep", "rp", "st1", "st2", "kc"}
            db.AddUser(id, "x")
            db.Run("INSERT INTO USR_SUBSYSTEMPERMISSION (JimushoID, UserID, SubSystemID) VALUES ('J001', @U, 'S1'), ('J001', @U, 'S2')", "@U", id)
        Next
        ' All five users start with S1 and S2; they are listed out of order, so the result cannot
        ' come from list order.
        Licensed("st2", 0)
        Licensed("kc", 0, komonsaki:=True)
        Licensed("rep", 0, represent:=True)
        Licensed("st1", 0)
        Licensed("rp", 0, representPermission:=True)
        db.User.User.UserID = "rep"
        group.License.SystemControls.Add(New SystemControlModel With {.SubSystemID = "S1", .LicenseCount = 2})

        db.Logic.SetUserInfo(db.User, group)

        ' Only rep (Represent) and rp (RepresentPermission) keep S1; st1, st2 and kc lose it, and
        ' every S2 permission is removed.
        Assert.Equal({"rep,S1", "rp,S1"}, Values("SELECT UserID, SubSystemID FROM USR_SUBSYSTEMPERMISSION ORDER BY SubSystemID, UserID"))
    End Sub

    <Fact>
    Public Sub AFailure_RollsEverythingBack()
        db.AddUser("old", "x", internalID:=7)
        db.AddUser("gone", "x", internalID:=8)
        Licensed("new", 7)
        For i = 1 To 2   ' the same option licence twice: the second insert is refused
            group.License.OptionLicenses.Add(New OptionLicenseModel With {.SubSystemID = "S1", .OptionLicenseID = "O1"})
        Next

        ' Any exception is accepted; the test only checks what is left afterwards.
        Assert.ThrowsAny(Of Exception)(Sub() db.Logic.SetUserInfo(db.User, group))

        ' The user table is unchanged (new was not added and gone was not deleted), so all of the
        ' work runs in one transaction that rolls back.
        Assert.Equal({"gone", "old"}, Values("SELECT UserID FROM USR_USER ORDER BY UserID"))
        Assert.Empty(Values("SELECT SubSystemID FROM OPT_LICENCE"))
    End Sub

End Class
