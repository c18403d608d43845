Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.Library.Strings

Namespace DataAccess

    ''' <summary>
    ''' ユーザー情報(USR_USER)と権限・ヒロバ・割り当て情報のデータアクセス
    ''' </summary>
    Public Class UserInfoDac
        Inherits DacBase

        ''' <summary>
        ''' Shared column list for every USR_USER read. It ends with a space so a WHERE clause can
        ''' be appended directly. ToUserSettei reads these columns by name, so removing one here
        ''' makes that mapping throw.
        ''' </summary>
        Private Const SelectUser As String = "SELECT UserID, UserName, UserNameRyakusyo, Password, AdminiPermission, KomonsakiUserKbn, " &
                                             "WindowsAccount, WindowsPassword, KeiriSystemKbn, InternalID FROM USR_USER "

        ''' <summary>ユーザーIDでユーザー設定を取得する(該当なしの場合は UserID が空文字)</summary>
        Public Function GetUserEntry(ByVal jimushoID As String, ByVal userID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction) As UserSetteiData
            ' Looks up a user by office and user ID, passing timeout 0 because these user methods
            ' take no timeout parameter. ToUserSettei maps the first matching row, if there is
            ' one.
            Return ToUserSettei(Fill(SelectUser & "WHERE JimushoID = @JimushoID AND UserID = @UserID", "User", conn, tran, 0,
                                     "@JimushoID", jimushoID, "@UserID", userID))
        End Function

        ''' <summary>内部IDでユーザー設定を取得する(該当なしの場合は UserID が空文字)</summary>
        Public Function GetUserByInternalID(ByVal jimushoID As String, ByVal internalID As Integer, ByVal conn As SqlConnection, ByVal tran As SqlTransaction) As UserSetteiData
            ' Works like GetUserEntry but matches on the integer InternalID. If several rows of
            ' the office share an InternalID, only the first row returned is mapped.
            Return ToUserSettei(Fill(SelectUser & "WHERE JimushoID = @JimushoID AND InternalID = @InternalID", "User", conn, tran, 0,
                                     "@JimushoID", jimushoID, "@InternalID", internalID))
        End Function

        ''' <summary>
        ''' Maps the first row of the first table to a UserSetteiData and ignores any extra rows.
        ''' With no rows, the new object is returned unfilled, so this function never returns
        ''' Nothing.
        ''' </summary>
        Private Shared Function ToUserSettei(ByVal ds As DataSet) As UserSetteiData
            Dim data As New UserSetteiData
            If ds.Tables(0).Rows.Count > 0 Then
                Dim row As DataRow = ds.Tables(0).Rows(0)
                ' Every column goes through NullReplace, so a NULL becomes an empty string, False
                ' or 0 instead of failing on DBNull.
                data.UserID = NullReplace.NStr(row("UserID"))
                data.UserName = NullReplace.NStr(row("UserName"))
                data.UserNameRyakusyo = NullReplace.NStr(row("UserNameRyakusyo"))
                data.Password = NullReplace.NStr(row("Password"))
                ' NBool accepts a bit value, a "True"/"False" string or a number. For example, a
                ' stored 1 gives True and a stored 0 gives False.
                data.AdminiPermission = NullReplace.NBool(row("AdminiPermission"))
                data.KomonsakiUserKbn = NullReplace.NBool(row("KomonsakiUserKbn"))
                data.WindowsAccount = NullReplace.NStr(row("WindowsAccount"))
                data.WindowsPassword = NullReplace.NStr(row("WindowsPassword"))
                ' NInt turns NULL or non-numeric text into 0, so a stored NULL and a stored 0 look
                ' the same to callers.
                data.KeiriSystemKbn = NullReplace.NInt(row("KeiriSystemKbn"))
                data.InternalID = NullReplace.NInt(row("InternalID"))
            End If
            Return data
        End Function

        Private Shared Function UserParameters(ByVal usercontext As UserContextData, ByVal data As UserSetteiData) As Object()
            Return {"@JimushoID", usercontext.JimushoID, "@UserID", data.UserID, "@MotoUserID", data.MotoUserID, "@UserName", data.UserName,
                    "@UserNameRyakusyo", data.UserNameRyakusyo, "@Password", data.Password, "@AdminiPermission", data.AdminiPermission,
                    "@KomonsakiUserKbn", data.KomonsakiUserKbn, "@WindowsAccount", data.WindowsAccount, "@WindowsPassword", data.WindowsPassword,
                    "@KeiriSystemKbn", data.KeiriSystemKbn, "@InternalID", data.InternalID}
        End Function

        ''' <summary>ユーザー設定を登録する</summary>
        Public Sub InsertUserSettei(ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal usercontext As UserContextData, ByVal data As UserSetteiData)
            ' This is a plain INSERT with no existence check, so a UserID that already exists for
            ' the office is not merged into the existing row.
            Execute("INSERT INTO USR_USER (JimushoID, UserID, UserName, UserNameRyakusyo, Password, AdminiPermission, KomonsakiUserKbn, " &
                    "WindowsAccount, WindowsPassword, KeiriSystemKbn, InternalID) VALUES (@JimushoID, @UserID, @UserName, @UserNameRyakusyo, " &
                    "@Password, @AdminiPermission, @KomonsakiUserKbn, @WindowsAccount, @WindowsPassword, @KeiriSystemKbn, @InternalID)",
                    conn, tran, 0, UserParameters(usercontext, data))
        End Sub

        ''' <summary>ユーザー設定を更新する(改廃前のユーザーID MotoUserID の行を UserID に変える)</summary>
        Public Sub SetUserSettei(ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal usercontext As UserContextData, ByVal data As UserSetteiData)
            ' Matches the old ID in @MotoUserID and writes every column, including UserID, so one
            ' call both renames and updates. Example: MotoUserID "U01" with UserID "U02" turns the
            ' U01 row into U02. Equal IDs give a plain update, and a MotoUserID with no row
            ' changes nothing. Other tables keyed by user ID are not touched here;
            ' UpdateUserPermission, MessageBoardUserDac.RenameUser and
            ' FwkCmmSideMenuInfoDac.UpdateUserID each rename their own table.
            Execute("UPDATE USR_USER SET UserID = @UserID, UserName = @UserName, UserNameRyakusyo = @UserNameRyakusyo, Password = @Password, " &
                    "AdminiPermission = @AdminiPermission, KomonsakiUserKbn = @KomonsakiUserKbn, WindowsAccount = @WindowsAccount, " &
                    "WindowsPassword = @WindowsPassword, KeiriSystemKbn = @KeiriSystemKbn, InternalID = @InternalID " &
                    "WHERE JimushoID = @JimushoID AND UserID = @MotoUserID", conn, tran, 0, UserParameters(usercontext, data))
        End Sub

        ''' <summary>事務所のユーザー設定を全て取得する</summary>
        Public Function GetUserSettei(ByVal usercontext As UserContextData, ByVal conn As SqlConnection, ByVal tran As SqlTransaction) As UserSetteiResultData
            ' Returns every user of the office, ordered by UserID, in a table named "User" that
            ' has the SelectUser columns, wrapped in a result object.
            Return New UserSetteiResultData With {
                .UserSetteiDs = Fill(SelectUser & "WHERE JimushoID = @JimushoID ORDER BY UserID", "User", conn, tran, 0, "@JimushoID", usercontext.JimushoID)}
        End Function

        ''' <summary>ユーザー設定を削除する</summary>
        Public Sub DeleteUserSettei(ByVal usercontext As UserContextData, ByVal userID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
            ' Deletes only the USR_USER row. The user's permission, side-menu and message-board
            ' rows have their own delete methods: DeleteUserPermission,
            ' FwkCmmSideMenuInfoDac.DeleteInfo and MessageBoardUserDac.DeleteInfoUserID.
            Execute("DELETE FROM USR_USER WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, 0,
                    "@JimushoID", usercontext.JimushoID, "@UserID", userID)
        End Sub

        ''' <summary>ユーザー認証画面の顧問先のチェックを設定する</summary>
        Public Sub KomonsakiPsermissionUpdate(ByVal permission As Boolean, ByVal jimushoID As String, ByVal userID As String,
                                              ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Writes only the KomonsakiPermission column of the user's USR_PERMISSION row through
            ' SavePermission, leaving FuncPermission as stored.
            SavePermission("KomonsakiPermission", permission, jimushoID, userID, conn, tran, timeout)
        End Sub

        ''' <summary>ユーザー認証画面の機能のチェックを設定する</summary>
        Public Sub FuncPsermissionUpdate(ByVal permission As Boolean, ByVal jimushoID As String, ByVal userID As String,
                                         ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Works like KomonsakiPsermissionUpdate but for the FuncPermission column. Both flags
            ' share one row per office and user.
            SavePermission("FuncPermission", permission, jimushoID, userID, conn, tran, timeout)
        End Sub

        ''' <summary>
        ''' The column name is concatenated into both statements rather than bound as a parameter,
        ''' so it must be a fixed column name; both callers pass string literals. The UPDATE sets
        ''' only that column and the INSERT lists only the key and that column, so a new row gets
        ''' the table's default for the other flag.
        ''' </summary>
        Private Shared Sub SavePermission(ByVal column As String, ByVal permission As Boolean, ByVal jimushoID As String, ByVal userID As String,
                                          ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            Save("UPDATE USR_PERMISSION SET " & column & " = @Permission WHERE JimushoID = @JimushoID AND UserID = @UserID",
                 "INSERT INTO USR_PERMISSION (JimushoID, UserID, " & column & ") VALUES (@JimushoID, @UserID, @Permission)",
                 conn, tran, timeout, "@JimushoID", jimushoID, "@UserID", userID, "@Permission", permission)
        End Sub

        ''' <summary>ユーザー権限のユーザーIDを改廃する</summary>
        Public Sub UpdateUserPermission(ByVal usercontext As UserContextData, ByVal userID As String, ByVal motoUserID As String,
                                        ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
            ' Renames the user in USR_PERMISSION from motoUserID to userID. The argument order
            ' here is new ID before old ID, while MessageBoardUserDac.RenameUser and
            ' FwkCmmSideMenuInfoDac.UpdateUserID take the old ID first. Swapping them renames in
            ' the wrong direction.
            Execute("UPDATE USR_PERMISSION SET UserID = @UserID WHERE JimushoID = @JimushoID AND UserID = @MotoUserID", conn, tran, 0,
                    "@JimushoID", usercontext.JimushoID, "@UserID", userID, "@MotoUserID", motoUserID)
        End Sub

        ''' <summary>ユーザー権限を削除する</summary>
        Public Sub DeleteUserPermission(ByVal usercontext As UserContextData, ByVal userID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction)
            ' Deletes the user's USR_PERMISSION row, removing KomonsakiPermission and
            ' FuncPermission at once.
            Execute("DELETE FROM USR_PERMISSION WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, 0,
                    "@JimushoID", usercontext.JimushoID, "@UserID", userID)
        End Sub

        ''' <summary>事務所ユーザー-顧問先割り当て情報を設定する</summary>
        Public Sub SetSupplyOrderInfo(ByVal jimushoID As String, ByVal userID As String, ByVal supplyOrderFlg As Boolean,
                                      ByVal supplyOrderCode As String, ByVal supplyOrderName As String,
                                      ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' There is one USR_SUPPLYORDER row per office and user. The UPDATE overwrites flag,
            ' code and name together, so changing only the flag still requires passing the code
            ' and name to keep. The INSERT carries the same three values.
            Save("UPDATE USR_SUPPLYORDER SET SupplyOrderFlg = @Flg, SupplyOrderCode = @Code, SupplyOrderName = @Name " &
                 "WHERE JimushoID = @JimushoID AND UserID = @UserID",
                 "INSERT INTO USR_SUPPLYORDER (JimushoID, UserID, SupplyOrderFlg, SupplyOrderCode, SupplyOrderName) " &
                 "VALUES (@JimushoID, @UserID, @Flg, @Code, @Name)", conn, tran, timeout,
                 "@JimushoID", jimushoID, "@UserID", userID, "@Flg", supplyOrderFlg, "@Code", supplyOrderCode, "@Name", supplyOrderName)
        End Sub

        ''' <summary>ヒロバのログイン情報を取得する(無い場合は空の情報)</summary>
        Public Function GetHirobaLoginInfo(ByVal jimushoID As String, ByVal userID As String,
                                           ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer) As HirobaLoginData
            ' Reads the user's Hiroba login row; if several rows match, only the first is used.
            Dim ds As DataSet = Fill("SELECT HirobaMemberSetting, HirobaUserID, HirobaPassword FROM USR_HIROBALOGIN " &
                                     "WHERE JimushoID = @JimushoID AND UserID = @UserID", "HirobaLogin", conn, tran, timeout,
                                     "@JimushoID", jimushoID, "@UserID", userID)
            ' With no row, the new HirobaLoginData is returned as constructed, so this never
            ' returns Nothing.
            Dim data As New HirobaLoginData
            If ds.Tables(0).Rows.Count > 0 Then
                Dim row As DataRow = ds.Tables(0).Rows(0)
                ' The stored integer is cast straight to FwkConst.HirobaMember. NULL or
                ' non-numeric text becomes 0, and an integer with no matching enum member is kept
                ' as is, because an enum cast does not check the value.
                data.HirobaMemberSetting = CType(NullReplace.NInt(row("HirobaMemberSetting")), FwkConst.HirobaMember)
                data.HirobaUserID = NullReplace.NStr(row("HirobaUserID"))
                data.HirobaPassword = NullReplace.NStr(row("HirobaPassword"))
            End If
            Return data
        End Function

        ''' <summary>ヒロバのログイン情報を保存する</summary>
        Public Sub SetHirobaLoginInfo(ByVal jimushoID As String, ByVal userID As String, ByVal data As HirobaLoginData,
                                      ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Stores the enum as its integer through CInt, the inverse of the cast in
            ' GetHirobaLoginInfo. Enum member values must therefore stay the same for stored rows
            ' to read back correctly. All three values are rewritten together.
            Save("UPDATE USR_HIROBALOGIN SET HirobaMemberSetting = @Setting, HirobaUserID = @HirobaUserID, HirobaPassword = @HirobaPassword " &
                 "WHERE JimushoID = @JimushoID AND UserID = @UserID",
                 "INSERT INTO USR_HIROBALOGIN (JimushoID, UserID, HirobaMemberSetting, HirobaUserID, HirobaPassword) " &
                 "VALUES (@JimushoID, @UserID, @Setting, @HirobaUserID, @HirobaPassword)", conn, tran, timeout,
                 "@JimushoID", jimushoID, "@UserID", userID, "@Setting", CInt(data.HirobaMemberSetting),
                 "@HirobaUserID", data.HirobaUserID, "@HirobaPassword", data.HirobaPassword)
        End Sub

    End Class

    ''' <summary>
    ''' サブシステム使用権限のデータアクセス
    ''' </summary>
    Public Class SubSystemPermissionDac
        Inherits DacBase

        ''' <summary>サブシステムの使用権限を付与する(付与済みの場合は何もしない)</summary>
        Public Sub InsertSubSystemPermission(ByVal jimushoID As String, ByVal userID As String, ByVal subSystemID As String, ByVal updateUserID As String,
                                             ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' The UPDATE assigns UpdateUserID to itself, so a matching row keeps every stored
            ' value; only the INSERT uses updateUserID. Example: if the row already exists with
            ' updater A, a call with updater B leaves A in that row.
            Save("UPDATE USR_SUBSYSTEMPERMISSION SET UpdateUserID = UpdateUserID WHERE JimushoID = @JimushoID AND UserID = @UserID AND SubSystemID = @SubSystemID",
                 "INSERT INTO USR_SUBSYSTEMPERMISSION (JimushoID, UserID, SubSystemID, UpdateUserID) VALUES (@JimushoID, @UserID, @SubSystemID, @UpdateUserID)",
                 conn, tran, timeout, "@JimushoID", jimushoID, "@UserID", userID, "@SubSystemID", subSystemID, "@UpdateUserID", updateUserID)
        End Sub

        ''' <summary>事務所の全ての使用権限(列 UserID, SubSystemID)</summary>
        Public Function PermissionList(ByVal jimushoID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer) As DataSet
            ' Returns every (UserID, SubSystemID) pair of the office in no set order, since there
            ' is no ORDER BY. A user with several subsystems appears once per subsystem.
            Return Fill("SELECT UserID, SubSystemID FROM USR_SUBSYSTEMPERMISSION WHERE JimushoID = @JimushoID", "SubSystemPermission",
                        conn, tran, timeout, "@JimushoID", jimushoID)
        End Function

        ''' <summary>サブシステムの使用権限を全て削除する</summary>
        Public Sub DeletePermissionSubSystemID(ByVal jimushoID As String, ByVal subSystemID As String,
                                               ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Removes the subsystem's grant for every user of the office. SetPermissionDelete
            ' removes the grant for one user only.
            Execute("DELETE FROM USR_SUBSYSTEMPERMISSION WHERE JimushoID = @JimushoID AND SubSystemID = @SubSystemID", conn, tran, timeout,
                    "@JimushoID", jimushoID, "@SubSystemID", subSystemID)
        End Sub

        ''' <summary>ユーザーのサブシステムの使用権限を削除する</summary>
        Public Sub SetPermissionDelete(ByVal jimushoID As String, ByVal userID As String, ByVal subSystemID As String,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Removes one user's grant for one subsystem. A grant that does not exist changes zero
            ' rows.
            Execute("DELETE FROM USR_SUBSYSTEMPERMISSION WHERE JimushoID = @JimushoID AND UserID = @UserID AND SubSystemID = @SubSystemID",
                    conn, tran, timeout, "@JimushoID", jimushoID, "@UserID", userID, "@SubSystemID", subSystemID)
        End Sub

    End Class

    ''' <summary>
    ''' メッセージ掲示板の宛先ユーザーのデータアクセス
    ''' </summary>
    Public Class MessageBoardUserDac
        Inherits DacBase

        ''' <summary>ユーザーIDを改廃する</summary>
        Public Sub RenameUser(ByVal jimushoID As String, ByVal motoUserID As String, ByVal userID As String,
                              ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Moves every MSG_INFOUSER row of the old ID in the office to the new ID. In this
            ' signature the old ID comes before the new ID.
            Execute("UPDATE MSG_INFOUSER SET UserID = @UserID WHERE JimushoID = @JimushoID AND UserID = @MotoUserID", conn, tran, timeout,
                    "@JimushoID", jimushoID, "@UserID", userID, "@MotoUserID", motoUserID)
        End Sub

        ''' <summary>ユーザー宛ての掲示を削除する</summary>
        Public Sub DeleteInfoUserID(ByVal jimushoID As String, ByVal userID As String,
                                    ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Deletes every MSG_INFOUSER row of the user in the office.
            Execute("DELETE FROM MSG_INFOUSER WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, timeout,
                    "@JimushoID", jimushoID, "@UserID", userID)
        End Sub

    End Class

    ''' <summary>
    ''' サイドメニューのデータアクセス
    ''' </summary>
    Public Class FwkCmmSideMenuInfoDac
        Inherits DacBase

        ''' <summary>ユーザーIDを改廃する(updateUserID は更新者)</summary>
        Public Sub UpdateUserID(ByVal jimushoID As String, ByVal motoUserID As String, ByVal userID As String,
                                ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer, ByVal updateUserID As String)
            ' Renames the user in CMM_SIDEMENUINFO and stamps updateUserID on each moved row. Here
            ' the updater is the last parameter, after timeout.
            Execute("UPDATE CMM_SIDEMENUINFO SET UserID = @UserID, UpdateUserID = @UpdateUserID WHERE JimushoID = @JimushoID AND UserID = @MotoUserID",
                    conn, tran, timeout, "@JimushoID", jimushoID, "@UserID", userID, "@MotoUserID", motoUserID, "@UpdateUserID", updateUserID)
        End Sub

        ''' <summary>ユーザーのサイドメニューを削除する</summary>
        Public Sub DeleteInfo(ByVal jimushoID As String, ByVal userID As String,
                              ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Deletes every side-menu row of the user in the office.
            Execute("DELETE FROM CMM_SIDEMENUINFO WHERE JimushoID = @JimushoID AND UserID = @UserID", conn, tran, timeout,
                    "@JimushoID", jimushoID, "@UserID", userID)
        End Sub

    End Class

End Namespace
