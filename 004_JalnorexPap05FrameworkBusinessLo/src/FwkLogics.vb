Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.DataAccess

''' <summary>
''' モバイル利用の制御
''' </summary>
Public Class FwkMobileControlLogic
    Inherits BusinessLogicBase

    ''' <summary>ユーザーがモバイルで使用中か</summary>
    Public Function IsMobileUser(ByVal usercontext As UserContextData, ByVal jimushoID As String, ByVal userID As String) As Boolean
        ' Any row in MOB_LOGINUSER for the office and user counts as mobile use. The usercontext
        ' argument is ignored, and the office comes from jimushoID. Passing Nothing for the
        ' connection makes DacBase open and close its own Pap05DB connection, and 0 selects the
        ' configured command timeout.
        Return DacBase.Fill("SELECT UserID FROM MOB_LOGINUSER WHERE JimushoID = @JimushoID AND UserID = @UserID", "MobileUser",
                            Nothing, Nothing, 0, "@JimushoID", jimushoID, "@UserID", userID).Tables(0).Rows.Count > 0
    End Function

End Class

''' <summary>
''' 排他・予約情報
''' </summary>
Public Class FwkExclusionLogic
    Inherits BusinessLogicBase

    ''' <summary>ログインユーザー自身の排他・予約情報を削除する</summary>
    Public Sub ClearMyExclusion(ByVal usercontext As UserContextData)
        ' Deletes every exclusion and reservation row of the logged-in user in that office. It
        ' runs on its own connection outside any transaction, so it does not join other work.
        DacBase.Execute("DELETE FROM CMM_EXCLUSION WHERE JimushoID = @JimushoID AND UserID = @UserID", Nothing, Nothing, 0,
                        "@JimushoID", usercontext.JimushoID, "@UserID", usercontext.User.UserID)
    End Sub

End Class

''' <summary>
''' 帳票の印刷項目設定
''' </summary>
Public Class FwkPrintItemSettingLogic
    Inherits BusinessLogicBase

    ''' <summary>印刷項目設定のユーザーIDを改廃する</summary>
    Public Sub UpdatePrintItemSettingUser(ByVal usercontext As UserContextData, ByVal motoUserID As String, ByVal userID As String,
                                          ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
        ' Moves all print item settings of the office from motoUserID to userID. The conn and tran
        ' arguments are passed through, so a user ID change can update this table in the caller's
        ' transaction.
        DacBase.Execute("UPDATE PRT_ITEMSETTING SET UserID = @UserID WHERE JimushoID = @JimushoID AND UserID = @MotoUserID", conn, tran, 0,
                        "@JimushoID", usercontext.JimushoID, "@UserID", userID, "@MotoUserID", motoUserID)
    End Sub

    ''' <summary>ユーザーの印刷項目設定を削除する</summary>
    Public Sub DeletePrintItemSettingUser(ByVal usercontext As UserContextData, ByVal userID As String,
                                          ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
        ' Removes all print item settings of the user in the office on the caller's connection and
        ' transaction. If conn is Nothing, DacBase uses a connection of its own instead.
        DacBase.Execute("DELETE FROM PRT_ITEMSETTING WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, 0,
                        "@JimushoID", usercontext.JimushoID, "@UserID", userID)
    End Sub

End Class

''' <summary>
''' ユーザー情報(サブシステム使用権限)
''' </summary>
Public Class FwkUserInfoLogic
    Inherits BusinessLogicBase

    ''' <summary>サブシステム使用権限のユーザーIDを改廃する</summary>
    Public Sub updateUserSubSystem(ByVal usercontext As UserContextData, ByVal motoUserID As String, ByVal userID As String,
                                   ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
        ' Changes subsystem permission rows from motoUserID to userID on the caller's connection
        ' and transaction. It follows the same pattern as UpdatePrintItemSettingUser, so both
        ' tables can change together.
        DacBase.Execute("UPDATE USR_SUBSYSTEMPERMISSION SET UserID = @UserID WHERE JimushoID = @JimushoID AND UserID = @MotoUserID", conn, tran, 0,
                        "@JimushoID", usercontext.JimushoID, "@UserID", userID, "@MotoUserID", motoUserID)
    End Sub

    ''' <summary>ユーザーのサブシステム使用権限を削除する</summary>
    Public Sub DeleteUserSubSystem(ByVal usercontext As UserContextData, ByVal userID As String,
                                   ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
        ' Deletes every subsystem permission row of the user in the office. Zero matching rows is
        ' not an error, because the row count from Execute is discarded.
        DacBase.Execute("DELETE FROM USR_SUBSYSTEMPERMISSION WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, 0,
                        "@JimushoID", usercontext.JimushoID, "@UserID", userID)
    End Sub

End Class
