Imports Jalnorex.EpapCloud.EpapWebapi.Model
Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.Data.FwkConst
Imports Jalnorex.Pap05.Framework.DataAccess
Imports Jalnorex.Pap05.Framework.Library
Imports Jalnorex.Pap05.Framework.Library.Attribute
Imports Jalnorex.Pap05.Framework.Library.Strings
Imports System.Data.SqlClient
Imports System.Environment

''' <summary>
''' ログイン処理Logicクラス(Ver11.0.1)
''' </summary>
''' <remarks></remarks>
''' <history>
''' </history>
<ClassVersion("13.0.0")> Public Class FwkLoginLogic
    Inherits BusinessLogicBase

#Region "メソッド"
    ''' <summary>
    ''' ログイン処理を行う
    ''' </summary>
    ''' <param name="TerminalGuid"></param>
    ''' <param name="TerminalName"></param>
    ''' <param name="TimeOut"></param>
    ''' <param name="LocalType"></param>
    ''' <param name="EmergencyLogin"></param>
    ''' <returns></returns>
    ''' <remarks>'Ver11.1.2.1\Ver11.2.0.0 非アクティブ機能対応による変更　START ver15.2.0.0 特定汎用機能対応による修正</remarks>
    Public Function Login(ByVal UserContext As UserContextData, ByVal TerminalGuid As String, ByVal TerminalName As String, _
                          ByVal TimeOut As Integer, ByVal LocalType As FwkConst.LocalType, ByVal EmergencyLogin As Integer) _
                           As LoginResultData
        'Ver11.1.2.1\Ver11.2.0.0 非アクティブ機能対応による変更　END ver15.2.0.0 特定汎用機能対応による修正



        Dim rtn As LoginResultData = New LoginResultData(FwkConst.ReturnCode.Succeed, "")

        Dim logic As FwkAccessControllerLogic

        '【1】ユーザー認証
        Dim userDac As New LoginDac

        ' Loads the user record for this office and user ID; every rejection below returns early,
        ' leaving Code as Failed and a user-facing Message in rtn, while rtn.UserInfo keeps
        ' whatever SelectUser returned.
        rtn.UserInfo = userDac.SelectUser(UserContext.JimushoID, UserContext.User.UserID)
        With rtn.UserInfo.Tables("User")

            '【1-1】ユーザーが存在しない場合
            If .Rows.Count = 0 Then
                ' An unknown user ID fails here, before any password comparison or login-table
                ' work.
                rtn.Code = ReturnCode.Failed

                ' When the JLoginSelect/LoginInfo setting is 1 and this is not an emergency login
                ' (EmergencyLogin = 0), a generic "could not authenticate" text is used; otherwise
                ' the text says the user ID or password is wrong. The same rule is repeated for a
                ' password mismatch so both failures read alike.
                If RegUtil.GetSettingInteger("JLoginSelect", "LoginInfo") = 1 And EmergencyLogin = 0 Then
                    rtn.Message = "ユーザー認証できませんでした。"
                Else
                    rtn.Message = "ユーザIDまたは、パスワードに誤りがあります。"
                End If


                ' Returning here skips GarbageLoginUser and InsertLoginUser, so a failed lookup
                ' leaves the login table untouched.
                Return rtn

            End If

            '【1-2】パスワードが異なる場合
            If UserContext.User.Password.ToUpper <> NullReplace.NStr(.Rows(0).Item("Password")).ToUpper Then
                ' The password comparison is case-insensitive because both sides pass through
                ' ToUpper; the stored column is first normalized by NullReplace.NStr.
                rtn.Code = ReturnCode.Failed


                If RegUtil.GetSettingInteger("JLoginSelect", "LoginInfo") = 1 And EmergencyLogin = 0 Then
                    rtn.Message = "ユーザー認証できませんでした。"
                Else
                    rtn.Message = "ユーザIDまたは、パスワードに誤りがあります。"
                End If

                ' A wrong password also returns before any login row is written.
                Return rtn
            End If

        End With

        ' Once credentials match, a user that IsMobileUser reports as mobile may only sign in from
        ' the MOBILE_USER or MOBILE_PC local types.
        Dim MobileControlLogic As New FwkMobileControlLogic

        ' The empty Then branch is the allowed path: mobile clients fall through to the next
        ' checks, and every other LocalType gets the "in use on mobile" failure.
        If MobileControlLogic.IsMobileUser(UserContext, UserContext.JimushoID, UserContext.User.UserID) Then
            '   V10.2.0.4で追加\ e-PAPモバイル機能追加対応
            If LocalType = FwkConst.LocalType.MOBILE_USER Or LocalType = FwkConst.LocalType.MOBILE_PC Then
            Else


                rtn.Code = ReturnCode.Failed
                rtn.Message = "このユーザIDは、モバイルで使用中です。"

                Return rtn
            End If
        End If

        '【2】ログイン済みユーザー情報をチェック
        Dim loginUserDac As New LoginUserDac
        ' This one access-controller instance answers every cloud, remote, admin-group and
        ' komonsaki question asked in the rest of the method.
        logic = New FwkAccessControllerLogic

        ' Runs before SelectLoginUser, so whatever GarbageLoginUser removes for this office using
        ' TimeOut is no longer counted as an existing login in the check below.
        loginUserDac.GarbageLoginUser(UserContext.JimushoID, TimeOut)

        ' Only the first returned row is read for the terminal GUID, terminal name and login
        ' account.
        Dim dtblLoginUser As DataTable = loginUserDac.SelectLoginUser(UserContext.JimushoID, UserContext.User.UserID).Tables("LoginUser")
        ' Any remaining login row for this user blocks the login, except for the cloud case where
        ' the row belongs to the calling terminal.
        If Not dtblLoginUser.Rows.Count = 0 Then

            'NetWork機能がオンで、自端末でログイン済みの場合
            If logic.isCloud(UserContext) AndAlso NullReplace.NStr(dtblLoginUser.Rows(0).Item("TerminalGuid")) = TerminalGuid Then
                ' In cloud mode, a login from the same TerminalGuid counts as reconnecting. The
                ' user's own exclusion data is cleared and Succeed is returned at once, skipping
                ' the remote checks and the InsertLoginUser step.
                Dim delLogic As New FwkExclusionLogic
                'ログインユーザが自分自身のログイン情報(排他情報・予約情報)を削除する
                'ログインユーザが自分自身の排他をしていたとしても問題なかろう
                delLogic.ClearMyExclusion(UserContext)
                Return rtn
            End If

            ' The rejection text includes the computer name and Windows account of the existing
            ' login row, so the user can see which machine holds the ID.
            rtn.Code = ReturnCode.Failed
            rtn.Message = "このユーザIDは、" & _
                                    "コンピュータ名(" & NullReplace.NStr(dtblLoginUser.Rows(0).Item("TerminalName")) & ")の" & _
                                    "Windowsユーザ(" & NullReplace.NStr(dtblLoginUser.Rows(0).Item("LoginAccount")) & ")で使用中です。"

            Return rtn

        End If


        ' Ver16.0.1 2016/02/16 すでにe-PAPにログインしている場合、ログインできないように追加
        '  ユーザーチェック
        If logic.isRemote(UserContext) Then
            ' Looks up login rows in this office by the Windows account of the current process,
            ' System.Environment.UserName, rather than by application user ID. Any match means
            ' that Windows user is already signed in.
            Dim dtblLoginAccount As DataTable = loginUserDac.SelectLoginAccount(UserContext.JimushoID, System.Environment.UserName).Tables("LoginUser")

            If dtblLoginAccount.Rows.Count > 0 Then
                rtn.Code = ReturnCode.Failed
                rtn.Message = "このWindowsユーザは、すでにe-PAPにログインしています。"
                Return rtn
            End If
        End If

        ' Ver16.0.1 end

        '【3】リモート機能が利用可能か？
        'Remote機能がオンの場合
        If logic.isRemote(UserContext) Then

            ' Remote mode is refused unless GetRemoteKbn returns exactly "1"; any other string,
            ' including an empty one, fails here.
            Dim remoteKbn As String = logic.GetRemoteKbn(UserContext)
            If remoteKbn <> "1" Then
                rtn.Code = ReturnCode.Failed
                rtn.Message = "リモート機能が有効になっていません。"

                Return rtn
            End If
        End If

        '【4】導入用ID/パスワードでe-PAP事務所ログインは禁止
        If logic.isRemote(UserContext) AndAlso UserContext.User.UserID = "e-pap" AndAlso UserContext.User.Password.ToUpper = "JALNOREX" Then
            ' In remote mode the fixed setup ID/password pair checked in the condition above is
            ' rejected. The password side is compared case-insensitively through ToUpper.
            rtn.Code = ReturnCode.Failed
            rtn.Message = "導入用ID、パスワードはe-PAPリモートステーションでは使用できません。"

            Return rtn
        End If

        '【5】標準WindowsユーザではNetWork+Remote利用の場合、事務所ユーザでログインはできない'ver11.2.0.0
        '【リモート機能管理者】と[顧問先ユーザ]でないと事務所ログインは禁止
        If logic.GetRemoteKbn(UserContext) = "1" AndAlso _
            LocalType = FwkConst.LocalType.SERVER AndAlso _
            Not logic.IsAdminGroup(UserContext) _
            AndAlso Not logic.IsKomonsakiUser(UserContext, UserContext.User.UserID) Then

            ' Fires only when the remote setting is "1", the client is the SERVER local type, and
            ' the user is neither in the admin group nor a komonsaki user. All four conditions
            ' must hold; AndAlso stops at the first false one.
            rtn.Code = ReturnCode.Failed
            rtn.Message = "標準Windowsユーザでは、事務所用のログインIDは使用できません。"                 'Remote機能

            Return rtn
        End If

        '【5.5】'Ver11.2.0.0 リモート機能管理者以外は顧問先ユーザでログインできない
        If logic.isRemote(UserContext) AndAlso logic.IsAdminGroup(UserContext) _
            AndAlso logic.IsKomonsakiUser(UserContext, UserContext.User.UserID) Then

            ' In remote mode, a user who is both in the admin group and a komonsaki user is
            ' refused with the komonsaki-user message.
            rtn.Code = ReturnCode.Failed
            rtn.Message = "指定されたユーザIDは顧問先ユーザのため、このIDではログインできません。"                'Remote機能

            Return rtn

        End If

        '【6】'Ver11.2.0.0 全社はリモートに接続している場合顧問先ユーザでログインできない
        If logic.GetRemoteKbn(UserContext) = "1" AndAlso _
        LocalType = FwkConst.LocalType.REMOTE_PC AndAlso _
        logic.IsKomonsakiUser(UserContext, UserContext.User.UserID) Then

            ' A komonsaki user connecting with the REMOTE_PC local type is refused when the remote
            ' setting is "1", whatever their admin-group status.
            rtn.Code = ReturnCode.Failed
            rtn.Message = "指定されたユーザIDは顧問先ユーザのため、このIDではログインできません。"                'Remote機能

            Return rtn
        End If


        'ver11.1.2.1
        '【7】非アクティブ機能による強制ログオフ(ver15.2.0.0特定汎用には存在しない)

        '【8】ログイン情報を登録
        Try
            ' Only reached once every check has passed. The login row ties this user to
            ' TerminalGuid and TerminalName, which is what SelectLoginUser later finds and what
            ' DeleteLoginUser and PollingUser address by GUID.
            loginUserDac.InsertLoginUser(UserContext.JimushoID, UserContext.User.UserID, TerminalGuid, TerminalName)
        Catch ex As Pap05DBException

            ' Only Pap05DBException is turned into a failed result; any other exception type
            ' propagates to the caller.
            rtn.Code = ReturnCode.Failed            'ver11.2.0.0
            rtn.Message = "ログインに失敗しました。"

            Return rtn
        End Try

        ' Success keeps the Succeed code and empty message set when rtn was constructed.
        Return rtn

    End Function

    ''' <summary>
    ''' ログインユーザー削除処理
    ''' </summary>
    ''' <param name="TerminalGuid"></param>
    ''' <remarks></remarks>
    Public Sub DeleteLoginUser(ByVal UserContext As UserContextData, ByVal TerminalGuid As String)

        'ログインユーザーを削除
        Dim userDac As New LoginUserDac
        ' Removes the login row for this office and terminal GUID. It is keyed by terminal rather
        ' than user ID, which releases the lock that Login checks for.
        userDac.DeleteLoginUser(UserContext.JimushoID, TerminalGuid)

    End Sub

    '' ver11.1.2.1
    ''' <summary>
    ''' ポーリング処理
    ''' </summary>
    ''' <param name="TerminalGuid"></param>
    ''' <remarks></remarks>
    Public Sub PollingUser(ByVal UserContext As UserContextData, ByVal TerminalGuid As String)

        'ポーリング処理
        Dim userDac As New LoginUserDac
        ' Hands the office and terminal GUID to the DAC's polling call. This is keyed the same way
        ' as DeleteLoginUser.
        userDac.PollingUser(UserContext.JimushoID, TerminalGuid)

    End Sub

    ''' <summary>
    ''' e-PAPセットアップ機能フラグを返す
    ''' </summary>
    ''' <param name="usercontext"></param>
    ''' <remarks></remarks>
    Public Function GetePAPSetupFlg(ByVal usercontext As UserContextData) As Boolean
        ' False is the default, but the final assignment below always overwrites it once the query
        ' returns.
        GetePAPSetupFlg = False

        Dim systemDac As New SystemInfoDac

        Dim table As DataTable
        ' Queries system info for the caller's office, passing Nothing for the two middle filters
        ' and 0 for the last argument.
        table = systemDac.GetSystemInfo(usercontext.JimushoID, Nothing, Nothing, 0).Tables("Systeminfo")

        ' Reads the flag from the first row only, converted through NullReplace.NBool.
        GetePAPSetupFlg = NullReplace.NBool(table.Rows(0).Item("ePAPSetupFlg"))
    End Function

    '' ver11.0.1
    Public Function GetBackupExclusion(ByVal userContext As UserContextData) As Boolean
        Dim logindac As New LoginDac

        ' Backup info is read per office from the first table of the returned DataSet.
        Dim ds = logindac.GetBackupInfo(userContext.JimushoID)

        ' No backup row for the office is reported as False instead of failing.
        If ds.Tables(0).Rows.Count < 1 Then
            Return False
        End If

        ' The ExecutionChk column of the first row is the flag that SetBackupExclusion writes.
        Return NullReplace.NBool(ds.Tables(0).Rows(0).Item("ExecutionChk"))
    End Function

    '' ver11.0.1
    Public Sub SetBackupExclusion(ByVal userContext As UserContextData, ByVal exclusionChk As Boolean)
        Dim logindac As New LoginDac

        ' Stores the flag for this office; GetBackupExclusion reads it back.
        logindac.SetBackupExclusion(userContext.JimushoID, exclusionChk)

    End Sub

    ''' <summary>
    ''' ダウンロードセットアップ機能フラグを返す
    ''' </summary>
    ''' <param name="usercontext"></param>
    ''' <remarks></remarks>
    Public Function GetDwldSetupFlg(ByVal usercontext As UserContextData) As Boolean

        ' Default value; it is overwritten by the final assignment once the query succeeds.
        GetDwldSetupFlg = False

        Dim systemDac As New SystemInfoDac

        '基本情報は、Jalnorex00から取得する
        Dim table As DataTable
        ' Uses a fixed office ID instead of usercontext.JimushoID, so every caller reads the same
        ' shared row.
        table = systemDac.GetSystemInfo("Jalnorex00", Nothing, Nothing, 0).Tables("Systeminfo")

        ' Takes DwldSetupFlg from the first row of that shared system info, through
        ' NullReplace.NBool.
        GetDwldSetupFlg = NullReplace.NBool(table.Rows(0).Item("DwldSetupFlg"))

    End Function
#Region "クラウドオンプレ共通化対応 ver11.1.2.1"
    ''' <summary>
    ''' クラウドのサーバ接続情報を電子台帳データベース接続設定に設定する
    ''' </summary>
    ''' <param name="usercontext"></param>
    ''' <param name="dbServer"></param>
    ''' <param name="pap05DbName"></param>
    ''' <param name="pap05LogDbName"></param>
    ''' <param name="nmDbName"></param>
    ''' <param name="nmLogDbName"></param>
    ''' <param name="shareDbName"></param>
    ''' <param name="dbUserID"></param>
    ''' <param name="dbPassword"></param>
    ''' <param name="timeout"></param>
    ''' <remarks></remarks>
    Public Sub SetCloudServerConfiguration(ByVal usercontext As UserContextData, ByVal dbServer As String, ByVal pap05DbName As String, ByVal pap05LogDbName As String,
                                           ByVal nmDbName As String, ByVal nmLogDbName As String, ByVal shareDbName As String,
                                           ByVal dbUserID As String, ByVal dbPassword As String, ByVal timeout As Integer)

        ' The usercontext argument is not used here; all values are passed straight to the
        ' ServerConfiguration singleton.
        ServerConfiguration.Instance.SetCloudServerConfiguration(dbServer, pap05DbName, pap05LogDbName, nmDbName, nmLogDbName, shareDbName, dbUserID, dbPassword, timeout)
    End Sub
    ''' <summary>
    ''' ユーザー情報テーブル(USR_USER)にユーザー(群)情報を設定する
    ''' </summary>
    ''' <param name="usercontext"></param>
    ''' <param name="groupInfo"></param>
    ''' <remarks></remarks>
    Public Sub SetUserInfo(ByVal usercontext As UserContextData, ByVal groupInfo As LoginGroupModel)

        ' All of these DAC and logic objects receive the same sqlconn/sqltran below, so user sync,
        ' cleanup and license updates commit or roll back as one unit.
        Dim userDac As New UserInfoDac
        Dim loginUserDac As New LoginUserDac
        Dim msgUserDac As New MessageBoardUserDac
        Dim sidemenuDac As New FwkCmmSideMenuInfoDac

        Dim printItemSettingLogic As New FwkPrintItemSettingLogic    ''ver11.1.2.1

        Dim userinfoLogic As New FwkUserInfoLogic

        ' One connection to the Pap05DB setting is shared by every step of this method.
        Dim sqlconn As SqlConnection = Connection.Create("Pap05DB")

        Dim sqltran As SqlTransaction
        sqlconn.Open()                                                                      ''ver11.1.2.1
        ' The transaction is begun before the Try, so the Catch can always roll it back.
        sqltran = sqlconn.BeginTransaction()                                                ''ver11.1.2.1

        Try

            '★キャビネット用処理は事務所+顧問先でパッケージ化されたDLLで行う
            Dim cabinetLogic As Object = InstanceUtil.CreateInstance("GyomuShoribo.BusinessLogic.dll", "CmmGyomuShoriboCommonLogic", Nothing)

            ' First pass: for each user in groupInfo.Users, either insert a new user row or update
            ' the existing one, then apply renames to dependent data.
            For Each licensedUser As UserModel In groupInfo.Users
                Dim isAdd As Boolean = False
                Dim userSetteiData As UserSetteiData = Nothing

                ' Looks for an existing row by user ID first. An empty UserID in the result means
                ' no match.
                userSetteiData = userDac.GetUserEntry(usercontext.JimushoID, licensedUser.UserID, sqlconn, sqltran)

                If userSetteiData.UserID = String.Empty Then
                    ' Falls back to InternalID, so a user whose ID changed is still found.
                    ' Example: a stored "U01" with InternalID 7, now licensed as "U02" with
                    ' InternalID 7, is matched here and later renamed from U01 to U02.
                    userSetteiData = userDac.GetUserByInternalID(usercontext.JimushoID, licensedUser.InternalID, sqlconn, sqltran)
                    If userSetteiData.UserID = String.Empty Then
                        ' Only when neither the ID nor the InternalID matches is the user
                        ' inserted.
                        isAdd = True
                    End If
                End If

                '改廃ユーザーID
                userSetteiData.MotoUserID = userSetteiData.UserID

                '更新用基本情報
                userSetteiData.UserID = licensedUser.UserID
                ' Names are cut with MidB2 from position 1, to 30 for the full name and 10 for the
                ' short name.
                userSetteiData.UserName = MidB2(licensedUser.UserName, 1, 30).Value
                userSetteiData.UserNameRyakusyo = MidB2(licensedUser.UserNameRyakusyo, 1, 10).Value
                ' Password and Windows account fields are cleared on every sync, for new and
                ' existing users alike.
                userSetteiData.Password = String.Empty
                userSetteiData.AdminiPermission = licensedUser.AdminiPermission
                userSetteiData.KomonsakiUserKbn = licensedUser.KomonsakiUserKbn
                userSetteiData.WindowsAccount = String.Empty
                userSetteiData.WindowsPassword = String.Empty
                userSetteiData.KeiriSystemKbn = NullReplace.NInt(licensedUser.KeiriSystemKbn)
                userSetteiData.InternalID = licensedUser.InternalID

                If isAdd Then
                    ' New users get their row, then the komonsaki and function permission flags
                    ' from the licensed model.
                    userDac.InsertUserSettei(sqlconn, sqltran, usercontext, userSetteiData)

                    '事務所側のライセンス用
                    '　ユーザー認証画面のチェックを設定する
                    '　(クラウドは事務所ユーザー-顧問先ユーザーチェック)
                    userDac.KomonsakiPsermissionUpdate(licensedUser.KomonsakiPermissionFlg, usercontext.JimushoID, licensedUser.UserID, sqlconn, sqltran, 0)
                    userDac.FuncPsermissionUpdate(licensedUser.FuncPermissionFlg, usercontext.JimushoID, licensedUser.UserID, sqlconn, sqltran, 0)

                    '事務所の非ライセンスユーザー環境、または 顧問先ユーザーの場合はキャビネット用で事務所ユーザー-顧問先割り当て情報を作成する
                    '基本的にinsertをするのは最初のインストール時
                    If usercontext.User.GroupKbn = "1" OrElse userSetteiData.KomonsakiUserKbn Then
                        ' Supply order info is created for a new user only when the current user's
                        ' GroupKbn is "1" or the new user is a komonsaki user.
                        userDac.SetSupplyOrderInfo(usercontext.JimushoID, licensedUser.UserID, False, "", "", sqlconn, sqltran, 0)
                    End If
                Else
                    ' Existing users are updated; MotoUserID holds the old ID, so the calls below
                    ' can move data from the old ID to the new one.
                    userDac.SetUserSettei(sqlconn, sqltran, usercontext, userSetteiData)

                    'ユーザ権限情報を更新する'V10.2.0.4 e-PAPモバイル対応
                    userDac.UpdateUserPermission(usercontext, userSetteiData.UserID, userSetteiData.MotoUserID, sqlconn, sqltran)

                    'メッセージ掲示板
                    'sp_Update_MsgSBUserID蓄積プロシージャではなく、DACで行う
                    msgUserDac.RenameUser(usercontext.JimushoID, userSetteiData.MotoUserID, userSetteiData.UserID, sqlconn, sqltran, 0)

                    'サイドメニュー
                    'sp_Update_SideMenuUserID蓄積プロシージャではなく、DACで行う
                    sidemenuDac.UpdateUserID(usercontext.JimushoID, userSetteiData.MotoUserID, userSetteiData.UserID, sqlconn, sqltran, 0, userSetteiData.UserID)

                    ' Print item settings and subsystem usage are moved only when the ID really
                    ' changed. The message board and side menu calls above run even when both IDs
                    ' are equal.
                    If userSetteiData.MotoUserID <> userSetteiData.UserID Then
                        printItemSettingLogic.UpdatePrintItemSettingUser(usercontext, userSetteiData.MotoUserID, userSetteiData.UserID, sqlconn, sqltran)

                        'V10.1直系　サブシステム使用権限更新処理を追加
                        userinfoLogic.updateUserSubSystem(usercontext, userSetteiData.MotoUserID, userSetteiData.UserID, sqlconn, sqltran)
                    End If
                End If

                '蓄積GyomuShoribo
                If Not cabinetLogic Is Nothing Then
                    ' Operation code 0 with old and new IDs tells the cabinet logic to update, as
                    ' opposed to code 1 in the deletion pass. It is invoked by name through
                    ' InstanceUtil, and is skipped when CreateInstance returned Nothing.
                    Dim methodParams() As Object = {usercontext, 0, userSetteiData.MotoUserID, userSetteiData.UserID, sqlconn, sqltran}
                    InstanceUtil.ExcuteInstanceMethod(cabinetLogic, "UpdateDeleteGyomuShoriboUserID", methodParams)
                End If

                'ヒロバログイン情報更新
                If usercontext.User.UserID.Equals(licensedUser.UserID) Then
                    ' Only the signed-in user's own entry gets Hiroba login data, saved with their
                    ' current user ID and password and the MEMBER_SAVE setting.
                    Dim hirobaLoginData As HirobaLoginData
                    hirobaLoginData = userDac.GetHirobaLoginInfo(usercontext.JimushoID, usercontext.User.UserID, sqlconn, sqltran, 0)
                    hirobaLoginData.HirobaMemberSetting = HirobaMember.MEMBER_SAVE
                    hirobaLoginData.HirobaUserID = usercontext.User.UserID
                    hirobaLoginData.HirobaPassword = usercontext.User.Password
                    userDac.SetHirobaLoginInfo(usercontext.JimushoID, usercontext.User.UserID, hirobaLoginData, sqlconn, sqltran, 0)
                End If
            Next

            'ユーザー情報テーブル(USR_USER)の存在をチェックし、存在しないユーザーは削除する'ver11.1.2.1
            Dim systemSettei As UserSetteiResultData
            ' Second pass: reread all user rows inside the same transaction, so this pass also
            ' sees the inserts and renames just made.
            systemSettei = userDac.GetUserSettei(usercontext, sqlconn, sqltran)

            ' A stored user missing from groupInfo.Users is a deletion candidate. The inner loop
            ' is a linear search, so cost grows with stored users times licensed users.
            For Each dr As DataRow In systemSettei.UserSetteiDs.Tables(0).Rows
                Dim _flg As Boolean = False
                Dim _userID As String = NullReplace.NStr(dr("UserID"))
                For Each licensedUser As UserModel In groupInfo.Users
                    If licensedUser.UserID = _userID Then
                        _flg = True
                        Exit For
                    End If
                Next
                If _flg = False Then
                    Dim dsLoginUser As DataSet
                    dsLoginUser = loginUserDac.SelectLoginUser(usercontext.JimushoID, _userID, sqlconn, sqltran)
                    ' A candidate with any login row is kept; only users with no login row are
                    ' deleted, together with their dependent data.
                    If dsLoginUser.Tables(0).Rows.Count = 0 Then

                        ' Deletes the user row first, then the message board, side menu,
                        ' permission, cabinet, print item and subsystem data for the same ID.
                        userDac.DeleteUserSettei(usercontext, _userID, sqlconn, sqltran)

                        'メッセージ掲示板
                        'sp_Delete_InfoUserIDプロシージャではなく、DACで行う
                        msgUserDac.DeleteInfoUserID(usercontext.JimushoID, _userID, sqlconn, sqltran, 0)

                        'サイドメニュー
                        'sp_Delete_SideMenuUserIDプロシージャではなく、DACで行う
                        sidemenuDac.DeleteInfo(usercontext.JimushoID, _userID, sqlconn, sqltran, 0)

                        'ver11.1.2.12
                        userDac.DeleteUserPermission(usercontext, _userID, sqlconn, sqltran)

                        'キャビネット用
                        If Not cabinetLogic Is Nothing Then
                            ' Code 1 with an empty new ID asks the cabinet logic to delete the
                            ' user's entries.
                            Dim methodParams() As Object = {usercontext, 1, _userID, "", sqlconn, sqltran}   'Ver11.1.2.1 使用者名称追加
                            InstanceUtil.ExcuteInstanceMethod(cabinetLogic, "UpdateDeleteGyomuShoriboUserID", methodParams)
                        End If

                        '放送-プリントアイテム情報更新処理
                        printItemSettingLogic.DeletePrintItemSettingUser(usercontext, _userID, sqlconn, sqltran)

                        userinfoLogic.DeleteUserSubSystem(usercontext, _userID, sqlconn, sqltran) 'V10.1直系
                    End If
                End If

            Next


            ' License processing below runs only when the license ReturnCode is "00"; otherwise
            ' only the user sync above is committed.
            Dim licensedInfo As LicenseModel = groupInfo.License

            If licensedInfo.ReturnCode.Equals("00") Then
                ''ver11.1.2.1
                Dim systemcontrolDac As New SystemControlDac
                Dim dsystemControl As DataSet

                '現在のシステム制御情報を取得、ライセンス追加初期化
                ''ver11.1.2.1
                dsystemControl = systemcontrolDac.GetSystemControlAll(usercontext.JimushoID, sqlconn, sqltran, 0)
                ' Snapshot of the current system control rows, taken before the clear below, so
                ' old license counts can be compared. The added LicenseDecrease column starts as
                ' DBNull in every row.
                dsystemControl.Tables(0).Columns.Add("LicenseDecrease", GetType(Boolean))
                ' Makes the DataTable.Select and Compute comparisons on this snapshot
                ' case-insensitive.
                dsystemControl.CaseSensitive = False

                ''ver11.1.2.1
                ''クラウドは全システムライセンス管理なので、サブシステムのライセンスを一旦クリア
                Dim clearDate As DateTime = New DateTime(1900, 1, 1)
                ' Clears subsystem licenses by writing an empty ID, empty name, zero count and
                ' 1900-01-01 dates. The loop then writes back each subsystem in the license.
                systemcontrolDac.UpdateSystemControl(usercontext.JimushoID, String.Empty, String.Empty, 0, clearDate, clearDate, sqlconn, sqltran, 0)
                ' Each licensed subsystem is written to the database and then matched to its
                ' snapshot row by SubSystemID.
                For Each sysInfo As SystemControlModel In licensedInfo.SystemControls
                    systemcontrolDac.UpdateSystemControl(usercontext.JimushoID,
                                                         sysInfo.SubSystemID,
                                                         sysInfo.SubSystemName,
                                                         sysInfo.LicenseCount,
                                                         sysInfo.StartDate,
                                                         sysInfo.EndDate,
                                                         sqlconn,
                                                         sqltran,
                                                         0)
                    ''ver11.1.2.1 減少システムかどうかを判定
                    Dim drs() As DataRow = dsystemControl.Tables(0).Select(String.Format("SubSystemID='{0}'", sysInfo.SubSystemID))
                    If drs.Length > 0 Then
                        ' Marks a decrease when the old count is greater than the new one.
                        ' Example: old 5, new 3 gives True; old 5, new 5 gives False. The snapshot
                        ' count is then replaced with the new value.
                        drs(0)("LicenseDecrease") = NullReplace.NInt(drs(0)("LicenseCount")) > sysInfo.LicenseCount
                        drs(0)("LicenseCount") = sysInfo.LicenseCount
                    End If
                Next
                ''ver11.1.2.1
                For Each dr1 As DataRow In dsystemControl.Tables(0).Rows
                    ' Snapshot rows never matched by a licensed subsystem still have DBNull; they
                    ' are treated as decreased to zero, so their permissions are removed later.
                    If IsDBNull(dr1("LicenseDecrease")) Then    ''ver11.2.0.1
                        dr1("LicenseDecrease") = True
                        dr1("LicenseCount") = 0
                    End If
                Next


                With licensedInfo
                    Dim systemInfoDac As New SystemInfoDac
                    ' Komonsaki license count and dates are stored for this office in the same
                    ' transaction.
                    systemInfoDac.SetKomonsakiLicense(usercontext.JimushoID, .NkyuyoSystemKbn,
                                                      .KomonsakiLicenseCount, .KomonsakiLicenseStartDate, .KomonsakiLicenseEndDate,
                                                      sqlconn, sqltran, 0)
                End With

                '********************************************************
                'オプション機能(クラウドは全システム分で登録する)
                '********************************************************
                'ver11.1.2.1
                Dim optionLicenceDac As New OptionLicenceDac
                '削除して全てを追加（操作履歴表示）
                optionLicenceDac.DeleteOptionLicence(usercontext.JimushoID, "1", sqlconn, sqltran, 0)
                ' Option licenses for this office are deleted and then reinserted from the license
                ' model. The same "1" value is passed to both the delete and each insert.
                For Each optionInfo As OptionLicenseModel In licensedInfo.OptionLicenses
                    optionLicenceDac.InsertOptionLicence(usercontext.JimushoID, usercontext.User.UserID,
                                                         optionInfo.SubSystemID,
                                                         optionInfo.OptionLicenseID,
                                                         optionInfo.SubSystemName,
                                                         optionInfo.SubSystemSortNumber,
                                                         optionInfo.OptionLicenseName,
                                                         optionInfo.IsVersionInfoDisplay,
                                                         optionInfo.IsOptionLiscenseInfoDisplay,
                                                         optionInfo.SortNumber,
                                                         optionInfo.StartDate,
                                                         optionInfo.EndDate,
                                                         "1",                ''クラウドバックアップ機能 計測プログラム時間指定機能 ver16.1.1.0
                                                         sqlconn,
                                                         sqltran,
                                                         0)
                Next

                ' The office's own system code and the five option/end-date pairs are written from
                ' the license.
                With licensedInfo
                    '自社システムコードを更新
                    systemcontrolDac.UpdateZaiSystemInfo(usercontext.JimushoID,
                                                         .SystemKbn, .SystemName,
                                                         .Option1, .Option1EndDate, .Option2, .Option2EndDate,
                                                         .Option3, .Option3EndDate, .Option4, .Option4EndDate,
                                                         .Option5, .Option5EndDate, sqlconn, sqltran, 0)
                End With

                'サブシステム権限管理は全社をクラウドと同じに設定
                'クラウドのサブシステムコード別ライセンス数が減少した場合は
                'レベルの低い使用者からライセンスを剥奪
                'すでに付与されてる場合は、追加しない'ver11.1.2.1
                Dim subSystemPermissionDac As New SubSystemPermissionDac
                ' On first login every subsystem in the snapshot, including those just zeroed, is
                ' granted to the user whose Represent flag is set.
                If groupInfo.IsFirstLogin Then
                    '初回ログインの場合はシステム管理者に設定
                    Dim holderUser As UserModel
                    ' Exit For leaves holderUser on the first user with Represent set.
                    For Each holderUser In groupInfo.Users
                        If holderUser.Represent Then
                            Exit For
                        End If
                    Next

                    ' One permission row per snapshot subsystem is inserted for the holder,
                    ' recorded as granted by the current user.
                    For Each dr As DataRow In dsystemControl.Tables(0).Rows
                        ''ver11.1.2.1
                        subSystemPermissionDac.InsertSubSystemPermission(usercontext.JimushoID, holderUser.UserID,
                                                                        NullReplace.NStr(dr("SubSystemID")),
                                                                        usercontext.User.UserID, sqlconn, sqltran, 0)
                    Next
                Else
                    '減少したシステムが存在する場合
                    If NullReplace.NInt(dsystemControl.Tables(0).Compute("Count(JimushoID)", "LicenseDecrease=true")) > 0 Then
                        ' Reached when not the first login and at least one snapshot row has
                        ' LicenseDecrease true; permissions are then trimmed to fit the new
                        ' counts.
                        Dim ds As DataSet
                        '権限モジュールの全権限情報
                        ds = subSystemPermissionDac.PermissionList(usercontext.JimushoID, sqlconn, sqltran, 0)
                        ' Each permission row gets a Level: 0 for Represent, 1 for
                        ' RepresentPermission, 3 for komonsaki users, and 2 for everyone else. A
                        ' larger number is revoked earlier.
                        ds.Tables(0).Columns.Add("Level", GetType(Integer))
                        ds.CaseSensitive = False
                        For Each user As UserModel In groupInfo.Users
                            ' Starts at 9, but every branch below overwrites it, so each user in
                            ' groupInfo gets 0 to 3.
                            Dim _level As Integer = 9
                            If user.Represent Then
                                _level = 0
                            ElseIf user.RepresentPermission Then
                                _level = 1
                            ElseIf user.KomonsakiUserKbn Then
                                _level = 3
                            Else
                                _level = 2
                            End If
                            ' The level is written onto every permission row of that user across
                            ' all subsystems.
                            For Each dr As DataRow In ds.Tables(0).Select(String.Format("UserID='{0}'", user.UserID))
                                dr("Level") = _level
                            Next
                        Next
                        For Each dr As DataRow In dsystemControl.Tables(0).Rows
                            ' A subsystem whose count is now 0 loses all its permission rows at
                            ' once.
                            If NullReplace.NInt(dr("LicenseCount")) = 0 Then
                                subSystemPermissionDac.DeletePermissionSubSystemID(usercontext.JimushoID, NullReplace.NStr(dr("SubSystemID")),
                                                                                   sqlconn, sqltran, 0)
                            ElseIf NullReplace.NBool(dr("LicenseDecrease")) Then
                                ' For a decreased subsystem, holders are ordered by Level
                                ' descending, then UserID ascending. Komonsaki users (3) come
                                ' first and the Represent user (0) last.
                                Dim _drs() As DataRow = ds.Tables(0).Select(String.Format("SubSystemID='{0}'", NullReplace.NStr(dr("SubSystemID"))),
                                                                            "Level desc, UserID asc")
                                Dim _drCnt As Integer = _drs.Length
                                ' Nothing is revoked when the new count still covers the current
                                ' holders.
                                If NullReplace.NInt(dr("LicenseCount")) < _drCnt Then
                                    ' Example: count 2 with 5 holders gives 3. The first three
                                    ' rows of the sorted list, the lowest-ranked holders, lose the
                                    ' permission.
                                    Dim _deleteCnt As Integer = _drCnt - NullReplace.NInt(dr("LicenseCount"))
                                    For _n As Integer = 0 To _drCnt - 1
                                        ' Stops after _deleteCnt rows, so the loop really runs
                                        ' from 0 to _deleteCnt - 1.
                                        If _n >= _deleteCnt Then
                                            Exit For
                                        End If
                                        With _drs(_n)
                                            subSystemPermissionDac.SetPermissionDelete(usercontext.JimushoID,
                                                                            NullReplace.NStr(.Item("UserID")),
                                                                            NullReplace.NStr(.Item("SubSystemID")),
                                                                            sqlconn, sqltran, 0)
                                        End With
                                    Next

                                End If
                            End If
                        Next
                    End If
                End If

            End If


            ' Commit happens only after the user sync, the deletion pass and all license steps
            ' have finished without an exception.
            sqltran.Commit()            ''ver11.1.2.1

        Catch ex As Exception
            ' Any exception rolls back every change made in this method and is rethrown to the
            ' caller.
            sqltran.Rollback()          ''ver11.1.2.1
            Throw ex

        Finally
            ' The connection is disposed on both success and failure.
            If Not sqlconn Is Nothing Then
                sqlconn.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' ログイン時に必要なオートクロース解除処理(クラウド用)
    ''' </summary>
    ''' <param name="usercontext"></param>
    ''' <remarks></remarks>
    Public Sub FwkAutocloseOff(ByVal usercontext As UserContextData)
        '----電子台帳データベース
        Dim pap05DBName As String = RegUtil.GetSettingString("DataBase", "DataBase\Pap05DB")
        ' The five database names come from the DataBase settings section, one key per database.
        Dim pap05LogDBName As String = RegUtil.GetSettingString("DataBase", "DataBase\Pap05LogDB")
        Dim nmDBName As String = RegUtil.GetSettingString("DataBase", "DataBase\NMDB")
        Dim nmLogDBName As String = RegUtil.GetSettingString("DataBase", "DataBase\NMLogDB")
        Dim shareDBName As String = RegUtil.GetSettingString("DataBase", "DataBase\ShareDB")

        Dim loginDac As New LoginDac
        ' SetAutoclose is called once for each of the five names, in the order they were read.
        loginDac.SetAutoclose(pap05DBName)
        loginDac.SetAutoclose(pap05LogDBName)
        loginDac.SetAutoclose(nmDBName)
        loginDac.SetAutoclose(nmLogDBName)
        loginDac.SetAutoclose(shareDBName)

    End Sub

#End Region

#End Region

End Class
