Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.DataAccess
Imports Jalnorex.Pap05.Framework.Library
Imports Jalnorex.Pap05.Framework.Library.Strings

''' <summary>
''' 利用形態(クラウド・リモート)と利用者の権限の判定
''' </summary>
Public Class FwkAccessControllerLogic
    Inherits BusinessLogicBase

    ''' <summary>クラウド(NetWork機能)で利用中か(設定 System\Cloud が 1)</summary>
    Public Function isCloud(ByVal usercontext As UserContextData) As Boolean
        ' The usercontext argument is not read here. The result depends only on the System\Cloud
        ' setting, and every value other than 1 counts as not cloud.
        Return RegUtil.GetSettingInteger("System", "Cloud") = 1
    End Function

    ''' <summary>リモートステーションで利用中か(設定 System\Remote が 1)</summary>
    Public Function isRemote(ByVal usercontext As UserContextData) As Boolean
        ' Works like isCloud but reads the Remote key. The usercontext argument is ignored, and
        ' only the value 1 gives True.
        Return RegUtil.GetSettingInteger("System", "Remote") = 1
    End Function

    ''' <summary>事務所のリモート機能区分("1" が利用可能。システム情報の RemoteKbn)</summary>
    Public Function GetRemoteKbn(ByVal usercontext As UserContextData) As String
        ' Only usercontext.JimushoID comes from the caller. The answer is read from the table
        ' named Systeminfo in the returned set.
        Dim table As DataTable = New SystemInfoDac().GetSystemInfo(usercontext.JimushoID, Nothing, Nothing, 0).Tables("Systeminfo")
        If table.Rows.Count = 0 Then
            ' An office with no system information row gives an empty string rather than an error.
            Return String.Empty
        End If
        ' Only the first row is read if the query returns more than one.
        Return NullReplace.NStr(table.Rows(0).Item("RemoteKbn"))
    End Function

    ''' <summary>ログイン中の利用者が管理者(リモート機能管理者)か(ユーザーの AdminiPermission)</summary>
    Public Function IsAdminGroup(ByVal usercontext As UserContextData) As Boolean
        ' Looks up the logged-in user's own row. A missing user reaches NBool as Nothing.
        Return NullReplace.NBool(UserValue(usercontext, usercontext.User.UserID, "AdminiPermission"))
    End Function

    ''' <summary>ユーザーが顧問先ユーザーか(ユーザーの KomonsakiUserKbn)</summary>
    Public Function IsKomonsakiUser(ByVal usercontext As UserContextData, ByVal userID As String) As Boolean
        ' Unlike IsAdminGroup, this checks the userID argument rather than the logged-in user,
        ' though the office still comes from usercontext.
        Return NullReplace.NBool(UserValue(usercontext, userID, "KomonsakiUserKbn"))
    End Function

    ''' <summary>
    ''' Shared helper for both permission checks. Each call runs its own SelectUser query, so
    ''' checking two columns of one user costs two queries.
    ''' </summary>
    Private Shared Function UserValue(ByVal usercontext As UserContextData, ByVal userID As String, ByVal column As String) As Object
        Dim table As DataTable = New LoginDac().SelectUser(usercontext.JimushoID, userID).Tables("User")
        ' An unknown user gives Nothing, so the caller's conversion decides the answer. Otherwise
        ' it returns the named column of the first row, which may be DBNull.
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0).Item(column))
    End Function

End Class
