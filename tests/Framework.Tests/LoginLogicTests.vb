Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.Data.FwkConst
Imports Jalnorex.Pap05.Framework.DataAccess

Public Class LoginLogicTests

    ''' <summary>
    ''' Each test instance builds a new database, so the tests share no rows.
    ''' </summary>
    Private ReadOnly db As New LoginDatabase()

    ''' <summary>
    ''' Returns one row for each login that LoginUser records for the user.
    ''' </summary>
    Private Function LoginsOf(ByVal userID As String) As DataRow()
        Return db.Rows("SELECT TerminalName, LoginAccount FROM LoginUser WHERE UserID = @U", "@U", userID)
    End Function

    <Fact>
    Public Sub Login_RecordsTheLogin_AndRefusesTheUserOnAnotherTerminal_UntilLogout()
        db.AddUser("u1", "Secret")
        ' The password was stored as "Secret" and "SECRET" is accepted, so this login matches the
        ' password regardless of case.
        Dim first = db.Login("u1", "SECRET", "PC-A")
        Assert.Equal(ReturnCode.Succeed, first.Code)
        Assert.Equal("u1", first.UserInfo.Tables("User").Rows(0)("UserID"))
        Assert.Equal("PC-A", LoginsOf("u1").Single()("TerminalName"))

        Dim second = db.Login("u1", "secret", "PC-B")
        Assert.Equal(ReturnCode.Failed, second.Code)
        ' The refusal names the terminal that holds the login and the Windows user name of this
        ' process.
        Assert.Equal("このユーザIDは、コンピュータ名(PC-A)のWindowsユーザ(" & Environment.UserName & ")で使用中です。", second.Message)

        ' Logout is keyed by the terminal GUID ("PC-A-guid"), and removing that row frees the user
        ' for PC-B.
        db.Logic.DeleteLoginUser(db.User, "PC-A-guid")
        Assert.Empty(LoginsOf("u1"))
        Assert.Equal(ReturnCode.Succeed, db.Login("u1", "secret", "PC-B").Code)
    End Sub

    <Fact>
    Public Sub UnknownUserOrWrongPassword_MessageDependsOnLoginInfoAndEmergencyLogin()
        db.AddUser("u1", "pw")
        Const Plain = "ユーザー認証できませんでした。"
        Const Detailed = "ユーザIDまたは、パスワードに誤りがあります。"
        ' With LoginInfo at 0, an unknown user and a wrong password both get the detailed message.
        Assert.Equal(Detailed, db.Login("nobody", "pw", "PC-A").Message)
        Assert.Equal(Detailed, db.Login("u1", "wrong", "PC-A").Message)
        LoginDatabase.Setting("JLoginSelect", "LoginInfo", 1)
        ' With LoginInfo at 1 the plain message is shown instead, unless emergency is 1, which
        ' brings the detailed message back.
        Assert.Equal(Plain, db.Login("nobody", "pw", "PC-A").Message)
        Assert.Equal(Plain, db.Login("u1", "wrong", "PC-A").Message)
        Assert.Equal(Detailed, db.Login("u1", "wrong", "PC-A", emergency:=1).Message)
        Assert.Equal(ReturnCode.Failed, db.Login("u1", "wrong", "PC-A").Code)
        ' None of the failed attempts left a login row.
        Assert.Empty(LoginsOf("u1"))
    End Sub

    <Fact>
    Public Sub MobileUser_IsRefusedUnlessTheTerminalIsMobile()
        db.AddUser("u1", "pw")
        ' A row in MOB_LOGINUSER marks the user as in use on mobile; only the MOBILE_USER terminal
        ' type gets past it.
        db.Run("INSERT INTO MOB_LOGINUSER (JimushoID, UserID) VALUES (@J, @U)", "@J", "J001", "@U", "u1")
        Dim refused = db.Login("u1", "pw", "PC-A")
        Assert.Equal("このユーザIDは、モバイルで使用中です。", refused.Message)
        Assert.Equal(ReturnCode.Succeed, db.Login("u1", "pw", "PHONE", LocalType.MOBILE_USER).Code)
    End Sub

    <Fact>
    Public Sub Sweep_RemovesStaleLogins_AndPollingKeepsALoginAlive()
        db.AddUser("u1", "pw")
        db.Login("u1", "pw", "PC-A")
        ' Eleven minutes back is enough for the sweep to treat the login as stale.
        Dim stale = DateTime.Now.AddMinutes(-11)
        db.Run("UPDATE LoginUser SET PollingTime = @T", "@T", stale)
        ' Polling refreshes the login's time, so PC-B is still refused.
        db.Logic.PollingUser(db.User, "PC-A-guid")
        Assert.Equal(ReturnCode.Failed, db.Login("u1", "pw", "PC-B").Code)

        ' The login is made stale again without a poll, so the next login sweeps it away and
        ' PC-B's row replaces it.
        db.Run("UPDATE LoginUser SET PollingTime = @T", "@T", stale)
        Assert.Equal(ReturnCode.Succeed, db.Login("u1", "pw", "PC-B").Code)
        Assert.Equal("PC-B", LoginsOf("u1").Single()("TerminalName"))
    End Sub

    <Fact>
    Public Sub SameTerminalOnTheCloud_ClearsOnlyItsOwnExclusions()
        db.AddUser("u1", "pw")
        db.Login("u1", "pw", "PC-A")
        db.Run("INSERT INTO CMM_EXCLUSION (JimushoID, ExclusionKey, UserID) VALUES ('J001', 'k1', 'u1'), ('J001', 'k2', 'u2')")
        Assert.Equal(ReturnCode.Failed, db.Login("u1", "pw", "PC-A").Code)   ' not on the cloud: in use

        ' With Cloud at 1, logging in again on the same terminal succeeds and deletes only u1's
        ' exclusion (k1), leaving u2's (k2).
        LoginDatabase.Setting("System", "Cloud", 1)
        Assert.Equal(ReturnCode.Succeed, db.Login("u1", "pw", "PC-A").Code)
        Assert.Equal({"k2"}, db.Rows("SELECT ExclusionKey FROM CMM_EXCLUSION").Select(Function(r) r(0)))
        Assert.Single(LoginsOf("u1"))
    End Sub

    <Fact>
    Public Sub RemoteRules_3To6()
        db.AddUser("staff", "pw")
        db.AddUser("admin", "pw", admin:=True)
        db.AddUser("client", "pw", komonsaki:=True)
        db.AddUser("adminclient", "pw", admin:=True, komonsaki:=True)
        db.AddUser("e-pap", "jalnorex", admin:=True)
        ' Remote is on in the registry, but the office row has RemoteKbn '0'.
        db.Run("INSERT INTO Systeminfo (JimushoID, RemoteKbn) VALUES ('J001', '0')")
        LoginDatabase.Setting("System", "Remote", 1)

        Assert.Equal("リモート機能が有効になっていません。", db.Login("admin", "pw", "R1", LocalType.REMOTE_PC).Message)
        db.Run("UPDATE Systeminfo SET RemoteKbn = '1'")
        Assert.Equal("導入用ID、パスワードはe-PAPリモートステーションでは使用できません。", db.Login("e-pap", "JALNOREX", "R1", LocalType.REMOTE_PC).Message)
        ' On the default SERVER type, a plain user is refused, and a user flagged as a client user
        ' is refused even when also admin; on REMOTE_PC, a client user is refused too.
        Assert.Equal("標準Windowsユーザでは、事務所用のログインIDは使用できません。", db.Login("staff", "pw", "R1").Message)
        Assert.Equal("指定されたユーザIDは顧問先ユーザのため、このIDではログインできません。", db.Login("adminclient", "pw", "R1").Message)
        Assert.Equal("指定されたユーザIDは顧問先ユーザのため、このIDではログインできません。", db.Login("client", "pw", "R1", LocalType.REMOTE_PC).Message)
        ' No refused attempt recorded a login.
        Assert.Empty(db.Rows("SELECT UserID FROM LoginUser"))

        Assert.Equal(ReturnCode.Succeed, db.Login("admin", "pw", "R1").Code)
        ' Ver16.0.1: the same Windows user cannot log in twice on a remote station.
        Assert.Equal("このWindowsユーザは、すでにe-PAPにログインしています。", db.Login("staff", "pw", "R2", LocalType.REMOTE_PC).Message)
    End Sub

    <Fact>
    Public Sub DatabaseRefusingTheLogin_Fails()
        db.AddUser("u1", "pw")
        db.AddUser("u2", "pw")
        db.Login("u1", "pw", "PC-A")
        Dim result = db.Login("u2", "pw", "PC-A")   ' the terminal already holds u1's login
        Assert.Equal(ReturnCode.Failed, result.Code)
        ' This failure gives the generic login message, not the in-use message.
        Assert.Equal("ログインに失敗しました。", result.Message)
    End Sub

    <Fact>
    Public Sub SetupFlags_ComeFromTheOfficeAndFromJalnorex00()
        ' The office row has ePAP on and Dwld off; the Jalnorex00 row has the opposite.
        db.Run("INSERT INTO Systeminfo (JimushoID, ePAPSetupFlg, DwldSetupFlg) VALUES ('J001', @T, @F), ('Jalnorex00', @F, @T)", "@T", True, "@F", False)
        Assert.True(db.Logic.GetePAPSetupFlg(db.User))
        Assert.True(db.Logic.GetDwldSetupFlg(db.User))
        db.Run("UPDATE Systeminfo SET ePAPSetupFlg = @F, DwldSetupFlg = @T WHERE JimushoID = 'J001'", "@T", True, "@F", False)
        ' Turning the office's ePAP flag off turns the result off, so ePAP follows the office row.
        Assert.False(db.Logic.GetePAPSetupFlg(db.User))
        db.Run("UPDATE Systeminfo SET DwldSetupFlg = @F WHERE JimushoID = 'Jalnorex00'", "@F", False)
        ' Dwld came back True while the office's flag was False, and False while it was True, so
        ' it follows the Jalnorex00 row.
        Assert.False(db.Logic.GetDwldSetupFlg(db.User))
    End Sub

    <Fact>
    Public Sub BackupExclusion_IsStored_AndFalseWithoutARow()
        ' With no BackupInfo row the result is False.
        Assert.False(db.Logic.GetBackupExclusion(db.User))
        db.Logic.SetBackupExclusion(db.User, True)
        Assert.True(db.Logic.GetBackupExclusion(db.User))
        db.Logic.SetBackupExclusion(db.User, False)
        Assert.False(db.Logic.GetBackupExclusion(db.User))
        ' Setting the value twice leaves a single row, so the second call updates the row the
        ' first one created.
        Assert.Single(db.Rows("SELECT ExecutionChk FROM BackupInfo"))
    End Sub

    <Fact>
    Public Sub SetCloudServerConfiguration_IsUsedByLaterConnections()
        ' Reconfiguring with new names, a new account and a new timeout of 42 changes the
        ' connections that Connection.Create builds afterwards.
        db.Logic.SetCloudServerConfiguration(db.User, db.Server, "P5", "P5Log", "NM5", "NMLog5", "Share5", "cloudUser", "cloudPass", 42)
        Dim builder As New SqlConnectionStringBuilder(Connection.Create("NMLogDB").ConnectionString)
        Assert.Equal({db.Server, "NMLog5", "cloudUser", "cloudPass"}, {builder.DataSource, builder.InitialCatalog, builder.UserID, builder.Password})
        Assert.Equal(42, builder.ConnectTimeout)
        Using conn = Connection.Create("ShareDB")
            conn.Open()
            Assert.Equal("Share5", conn.Database)
        End Using
    End Sub

    <Fact>
    Public Sub FwkAutocloseOff_TurnsAutoCloseOffOnTheFiveDatabasesOfTheSettings()
        ' Each name is the settings key plus the test base name, e.g. "NMDB_Pap05_4321_1".
        Dim names = {"Pap05DB", "Pap05LogDB", "NMDB", "NMLogDB", "ShareDB"}.Select(Function(key) key & "_" & db.Pap05DB).ToArray()
        For i = 0 To 4
            db.Open(names(i)).Dispose()   ' created with AUTO_CLOSE on
            ' The logic finds its five database names in these registry values under the DataBase
            ' section.
            LoginDatabase.Setting("DataBase", "DataBase\" & {"Pap05DB", "Pap05LogDB", "NMDB", "NMLogDB", "ShareDB"}(i), names(i))
        Next
        ' Only the five test databases are kept; the order follows sys.databases, which is enough
        ' because all five are compared to the same value.
        Dim autoClose = Function() db.Rows("SELECT name, is_auto_close_on FROM sys.databases").
                                      Where(Function(r) names.Contains(CStr(r("name")))).Select(Function(r) CBool(r("is_auto_close_on"))).ToArray()
        Assert.Equal({True, True, True, True, True}, autoClose())
        db.Logic.FwkAutocloseOff(db.User)
        Assert.Equal({False, False, False, False, False}, autoClose())
    End Sub

End Class
