Namespace DataAccess

    ''' <summary>
    ''' ログイン認証・バックアップ・データベース設定のデータアクセス
    ''' </summary>
    Public Class LoginDac
        Inherits DacBase

        ''' <summary>ユーザーを検索する(テーブル User)</summary>
        Public Function SelectUser(ByVal jimushoID As String, ByVal userID As String) As DataSet
            ' An unknown user gives an empty User table rather than Nothing. No connection is
            ' passed, so each call opens its own.
            Return Fill("SELECT UserID, UserName, Password, AdminiPermission, KomonsakiUserKbn FROM USR_USER " &
                        "WHERE JimushoID = @JimushoID AND UserID = @UserID",
                        "User", Nothing, Nothing, 0, "@JimushoID", jimushoID, "@UserID", userID)
        End Function

        ''' <summary>バックアップ実行中情報を取得する(テーブル BackupInfo、列 ExecutionChk)</summary>
        Public Function GetBackupInfo(ByVal jimushoID As String) As DataSet
            ' An office with no BackupInfo row gives an empty table. SetBackupExclusion creates
            ' that row the first time it runs.
            Return Fill("SELECT ExecutionChk FROM BackupInfo WHERE JimushoID = @JimushoID",
                        "BackupInfo", Nothing, Nothing, 0, "@JimushoID", jimushoID)
        End Function

        ''' <summary>バックアップ実行中情報を設定する</summary>
        Public Sub SetBackupExclusion(ByVal jimushoID As String, ByVal exclusionChk As Boolean)
            ' Inserts the row only when the update changed nothing. The two statements run on
            ' separate connections and outside any transaction.
            Save("UPDATE BackupInfo SET ExecutionChk = @ExecutionChk WHERE JimushoID = @JimushoID",
                 "INSERT INTO BackupInfo (JimushoID, ExecutionChk) VALUES (@JimushoID, @ExecutionChk)",
                 Nothing, Nothing, 0, "@JimushoID", jimushoID, "@ExecutionChk", exclusionChk)
        End Sub

        ''' <summary>データベースのオートクローズを解除する</summary>
        Public Sub SetAutoclose(ByVal dbName As String)
            ' A database name cannot be a parameter, so it goes in brackets with each ] doubled,
            ' for example a]b becomes [a]]b]. The statement runs on a Pap05DB connection.
            Execute("ALTER DATABASE [" & dbName.Replace("]", "]]") & "] SET AUTO_CLOSE OFF", Nothing, Nothing, 0)
        End Sub

    End Class

    ''' <summary>
    ''' ログイン中の端末(LoginUser)のデータアクセス
    ''' </summary>
    Public Class LoginUserDac
        Inherits DacBase

        ''' <summary>
        ''' Shared column list for the queries below. Each query appends its own WHERE clause, so
        ''' the trailing space is needed.
        ''' </summary>
        Private Const SelectColumns As String = "SELECT UserID, TerminalGuid, TerminalName, LoginAccount, LoginTime, PollingTime FROM LoginUser "

        ''' <summary>最終ポーリングから timeOut 分を過ぎたログインを削除する</summary>
        Public Sub GarbageLoginUser(ByVal jimushoID As String, ByVal timeOut As Integer)
            ' The cutoff is the current local time minus timeOut minutes. With timeOut 10 at
            ' 12:00, rows last polled before 11:50 are deleted. A negative timeOut moves the
            ' cutoff into the future and removes every login of the office.
            Execute("DELETE FROM LoginUser WHERE JimushoID = @JimushoID AND PollingTime < @Limit", Nothing, Nothing, 0,
                    "@JimushoID", jimushoID, "@Limit", DateTime.Now.AddMinutes(-timeOut))
        End Sub

        ''' <summary>ユーザーのログインを検索する(テーブル LoginUser)</summary>
        Public Function SelectLoginUser(ByVal jimushoID As String, ByVal userID As String) As DataSet
            ' Convenience overload that runs on its own connection without a transaction.
            Return SelectLoginUser(jimushoID, userID, Nothing, Nothing)
        End Function

        ''' <summary>ユーザーのログインを検索する(テーブル LoginUser)</summary>
        Public Function SelectLoginUser(ByVal jimushoID As String, ByVal userID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction) As DataSet
            ' Passing conn and tran lets a caller read the logins inside its own transaction.
            Return Fill(SelectColumns & "WHERE JimushoID = @JimushoID AND UserID = @UserID", "LoginUser", conn, tran, 0,
                        "@JimushoID", jimushoID, "@UserID", userID)
        End Function

        ''' <summary>Windowsユーザーのログインを検索する(テーブル LoginUser)</summary>
        Public Function SelectLoginAccount(ByVal jimushoID As String, ByVal windowsUser As String) As DataSet
            ' Matches on the Windows account recorded at login, which can cover several
            ' application users of the office.
            Return Fill(SelectColumns & "WHERE JimushoID = @JimushoID AND LoginAccount = @LoginAccount", "LoginUser", Nothing, Nothing, 0,
                        "@JimushoID", jimushoID, "@LoginAccount", windowsUser)
        End Function

        ''' <summary>ログインを登録する(Windowsユーザーは実行中のユーザー)</summary>
        Public Sub InsertLoginUser(ByVal jimushoID As String, ByVal userID As String, ByVal terminalGuid As String, ByVal terminalName As String)
            ' One timestamp fills both LoginTime and PollingTime through the single @Now
            ' parameter, so a new login starts with equal values.
            Dim now As DateTime = DateTime.Now
            ' LoginAccount records the Windows user running this process, not the application user
            ' ID.
            Execute("INSERT INTO LoginUser (JimushoID, TerminalGuid, UserID, TerminalName, LoginAccount, LoginTime, PollingTime) " &
                    "VALUES (@JimushoID, @TerminalGuid, @UserID, @TerminalName, @LoginAccount, @Now, @Now)", Nothing, Nothing, 0,
                    "@JimushoID", jimushoID, "@TerminalGuid", terminalGuid, "@UserID", userID, "@TerminalName", terminalName,
                    "@LoginAccount", Environment.UserName, "@Now", now)
        End Sub

        ''' <summary>端末のログインを削除する</summary>
        Public Sub DeleteLoginUser(ByVal jimushoID As String, ByVal terminalGuid As String)
            ' Keyed by terminal GUID, so only that terminal's login is removed even if the same
            ' user is logged in elsewhere.
            Execute("DELETE FROM LoginUser WHERE JimushoID = @JimushoID AND TerminalGuid = @TerminalGuid", Nothing, Nothing, 0,
                    "@JimushoID", jimushoID, "@TerminalGuid", terminalGuid)
        End Sub

        ''' <summary>端末のログインの最終ポーリング時刻を更新する</summary>
        Public Sub PollingUser(ByVal jimushoID As String, ByVal terminalGuid As String)
            ' Refreshes PollingTime so GarbageLoginUser keeps the row. An unknown GUID updates
            ' nothing and raises no error.
            Execute("UPDATE LoginUser SET PollingTime = @Now WHERE JimushoID = @JimushoID AND TerminalGuid = @TerminalGuid", Nothing, Nothing, 0,
                    "@JimushoID", jimushoID, "@TerminalGuid", terminalGuid, "@Now", DateTime.Now)
        End Sub

    End Class

End Namespace
