Namespace DataAccess

    ''' <summary>
    ''' システム情報(Systeminfo)のデータアクセス
    ''' </summary>
    Public Class SystemInfoDac
        Inherits DacBase

        ''' <summary>事務所のシステム情報を取得する(テーブル Systeminfo)</summary>
        Public Function GetSystemInfo(ByVal jimushoID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer) As DataSet
            ' Reads the Systeminfo row of one office, matched by JimushoID alone, into a table
            ' named "Systeminfo". The columns are the ones SetKomonsakiLicense writes plus
            ' ePAPSetupFlg, DwldSetupFlg and RemoteKbn, which no method in these classes writes.
            ' An office with no row yields no rows, so callers must check the row count before
            ' reading a row.
            Return Fill("SELECT JimushoID, ePAPSetupFlg, DwldSetupFlg, RemoteKbn, NkyuyoSystemKbn, KomonsakiLicenseCount, " &
                        "KomonsakiLicenseStartDate, KomonsakiLicenseEndDate FROM Systeminfo WHERE JimushoID = @JimushoID",
                        "Systeminfo", conn, tran, timeout, "@JimushoID", jimushoID)
        End Function

        ''' <summary>顧問先ライセンスを設定する</summary>
        Public Sub SetKomonsakiLicense(ByVal jimushoID As String, ByVal nkyuyoSystemKbn As String, ByVal licenseCount As Integer,
                                       ByVal startDate As Date, ByVal endDate As Date,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Save receives an UPDATE keyed on JimushoID and an INSERT carrying the same five
            ' values, and both share one parameter list. The UPDATE touches only the license
            ' columns, so ePAPSetupFlg, DwldSetupFlg and RemoteKbn keep their stored values. The
            ' INSERT omits those columns, so a new row gets whatever the table supplies for them.
            ' The start and end dates are written as given, and nothing here compares them.
            Save("UPDATE Systeminfo SET NkyuyoSystemKbn = @Kbn, KomonsakiLicenseCount = @Count, KomonsakiLicenseStartDate = @StartDate, " &
                 "KomonsakiLicenseEndDate = @EndDate WHERE JimushoID = @JimushoID",
                 "INSERT INTO Systeminfo (JimushoID, NkyuyoSystemKbn, KomonsakiLicenseCount, KomonsakiLicenseStartDate, KomonsakiLicenseEndDate) " &
                 "VALUES (@JimushoID, @Kbn, @Count, @StartDate, @EndDate)", conn, tran, timeout,
                 "@JimushoID", jimushoID, "@Kbn", nkyuyoSystemKbn, "@Count", licenseCount, "@StartDate", startDate, "@EndDate", endDate)
        End Sub

    End Class

    ''' <summary>
    ''' システム制御(サブシステム別ライセンス)と自社システム情報のデータアクセス
    ''' </summary>
    Public Class SystemControlDac
        Inherits DacBase

        ''' <summary>事務所の全サブシステムのライセンスを取得する</summary>
        Public Function GetSystemControlAll(ByVal jimushoID As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer) As DataSet
            ' Lists every subsystem license row of the office into a table named "SystemControl",
            ' ordered by SubSystemID as the database compares that column. This is the same key
            ' that UpdateSystemControl's single-subsystem path matches on.
            Return Fill("SELECT JimushoID, SubSystemID, SubSystemName, LicenseCount, StartDate, EndDate FROM SYS_SYSTEMCONTROL " &
                        "WHERE JimushoID = @JimushoID ORDER BY SubSystemID",
                        "SystemControl", conn, tran, timeout, "@JimushoID", jimushoID)
        End Function

        ''' <summary>
        ''' サブシステムのライセンスを設定する。サブシステムIDが空の場合は全サブシステムのライセンス(件数と期間)を設定する。
        ''' </summary>
        Public Sub UpdateSystemControl(ByVal jimushoID As String, ByVal subSystemID As String, ByVal subSystemName As String,
                                       ByVal licenseCount As Integer, ByVal startDate As Date, ByVal endDate As Date,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' VB string equality treats Nothing as equal to String.Empty, so a Nothing subSystemID
            ' also takes this bulk path.
            If subSystemID = String.Empty Then
                ' The bulk path sets count and period on every existing row of the office at once
                ' and leaves SubSystemName as stored. It inserts nothing, so an office with no
                ' rows changes zero rows. Example: an office with three subsystem rows and
                ' licenseCount 5 ends with all three rows at 5.
                Execute("UPDATE SYS_SYSTEMCONTROL SET LicenseCount = @Count, StartDate = @StartDate, EndDate = @EndDate WHERE JimushoID = @JimushoID",
                        conn, tran, timeout, "@JimushoID", jimushoID, "@Count", licenseCount, "@StartDate", startDate, "@EndDate", endDate)
                ' This Return keeps the single-subsystem Save below from also running with an
                ' empty SubSystemID after the bulk update.
                Return
            End If
            ' The single-subsystem path hands Save an UPDATE keyed by office and subsystem and an
            ' INSERT with the same six values. Unlike the bulk path, it also rewrites
            ' SubSystemName, so passing an empty subSystemName here overwrites the stored name.
            Save("UPDATE SYS_SYSTEMCONTROL SET SubSystemName = @Name, LicenseCount = @Count, StartDate = @StartDate, EndDate = @EndDate " &
                 "WHERE JimushoID = @JimushoID AND SubSystemID = @SubSystemID",
                 "INSERT INTO SYS_SYSTEMCONTROL (JimushoID, SubSystemID, SubSystemName, LicenseCount, StartDate, EndDate) " &
                 "VALUES (@JimushoID, @SubSystemID, @Name, @Count, @StartDate, @EndDate)", conn, tran, timeout,
                 "@JimushoID", jimushoID, "@SubSystemID", subSystemID, "@Name", subSystemName, "@Count", licenseCount,
                 "@StartDate", startDate, "@EndDate", endDate)
        End Sub

        ''' <summary>自社システム情報(システム区分とオプション1～5)を設定する</summary>
        Public Sub UpdateZaiSystemInfo(ByVal jimushoID As String, ByVal systemKbn As String, ByVal systemName As String,
                                       ByVal option1 As Boolean, ByVal option1EndDate As Date, ByVal option2 As Boolean, ByVal option2EndDate As Date,
                                       ByVal option3 As Boolean, ByVal option3EndDate As Date, ByVal option4 As Boolean, ByVal option4EndDate As Date,
                                       ByVal option5 As Boolean, ByVal option5EndDate As Date,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Uses the same Save pattern on SYS_ZAISYSTEMINFO, with one row per office keyed by
            ' JimushoID alone. All five option flags and end dates are written together, so
            ' changing one option requires passing the current values of the other four, or they
            ' are overwritten. Because Date is a value type, an option with no end date still
            ' passes a Date (Date.MinValue if left unset).
            Save("UPDATE SYS_ZAISYSTEMINFO SET SystemKbn = @SystemKbn, SystemName = @SystemName, " &
                 "Option1 = @Option1, Option1EndDate = @Option1EndDate, Option2 = @Option2, Option2EndDate = @Option2EndDate, " &
                 "Option3 = @Option3, Option3EndDate = @Option3EndDate, Option4 = @Option4, Option4EndDate = @Option4EndDate, " &
                 "Option5 = @Option5, Option5EndDate = @Option5EndDate WHERE JimushoID = @JimushoID",
                 "INSERT INTO SYS_ZAISYSTEMINFO (JimushoID, SystemKbn, SystemName, Option1, Option1EndDate, Option2, Option2EndDate, " &
                 "Option3, Option3EndDate, Option4, Option4EndDate, Option5, Option5EndDate) VALUES (@JimushoID, @SystemKbn, @SystemName, " &
                 "@Option1, @Option1EndDate, @Option2, @Option2EndDate, @Option3, @Option3EndDate, @Option4, @Option4EndDate, @Option5, @Option5EndDate)",
                 conn, tran, timeout, "@JimushoID", jimushoID, "@SystemKbn", systemKbn, "@SystemName", systemName,
                 "@Option1", option1, "@Option1EndDate", option1EndDate, "@Option2", option2, "@Option2EndDate", option2EndDate,
                 "@Option3", option3, "@Option3EndDate", option3EndDate, "@Option4", option4, "@Option4EndDate", option4EndDate,
                 "@Option5", option5, "@Option5EndDate", option5EndDate)
        End Sub

    End Class

    ''' <summary>
    ''' オプションライセンスのデータアクセス
    ''' </summary>
    Public Class OptionLicenceDac
        Inherits DacBase

        ''' <summary>区分のオプションライセンスを全て削除する</summary>
        Public Sub DeleteOptionLicence(ByVal jimushoID As String, ByVal optionKbn As String,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' Removes every option license of one OptionKbn for the office. Together with
            ' InsertOptionLicence, this lets a caller replace a whole OptionKbn set by deleting
            ' and then inserting each row inside the same tran, so a failure partway can be rolled
            ' back.
            Execute("DELETE FROM OPT_LICENCE WHERE JimushoID = @JimushoID AND OptionKbn = @OptionKbn", conn, tran, timeout,
                    "@JimushoID", jimushoID, "@OptionKbn", optionKbn)
        End Sub

        ''' <summary>オプションライセンスを登録する(updateUserID は操作したユーザー)</summary>
        Public Sub InsertOptionLicence(ByVal jimushoID As String, ByVal updateUserID As String, ByVal subSystemID As String,
                                       ByVal optionLicenseID As String, ByVal subSystemName As String, ByVal subSystemSortNumber As Integer,
                                       ByVal optionLicenseName As String, ByVal isVersionInfoDisplay As Boolean, ByVal isOptionLiscenseInfoDisplay As Boolean,
                                       ByVal sortNumber As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal optionKbn As String,
                                       ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer)
            ' This is a plain INSERT with no existence check, unlike the Save-based methods.
            ' Inserting the same key twice without DeleteOptionLicence first either adds a second
            ' row or fails on whatever key the table defines. OptionKbn is the method's last value
            ' parameter but goes second in the column list.
            Execute("INSERT INTO OPT_LICENCE (JimushoID, OptionKbn, SubSystemID, OptionLicenseID, SubSystemName, SubSystemSortNumber, " &
                    "OptionLicenseName, IsVersionInfoDisplay, IsOptionLiscenseInfoDisplay, SortNumber, StartDate, EndDate, UpdateUserID) " &
                    "VALUES (@JimushoID, @OptionKbn, @SubSystemID, @OptionLicenseID, @SubSystemName, @SubSystemSortNumber, " &
                    "@OptionLicenseName, @IsVersionInfoDisplay, @IsOptionLiscenseInfoDisplay, @SortNumber, @StartDate, @EndDate, @UpdateUserID)",
                    conn, tran, timeout, "@JimushoID", jimushoID, "@OptionKbn", optionKbn, "@SubSystemID", subSystemID,
                    "@OptionLicenseID", optionLicenseID, "@SubSystemName", subSystemName, "@SubSystemSortNumber", subSystemSortNumber,
                    "@OptionLicenseName", optionLicenseName, "@IsVersionInfoDisplay", isVersionInfoDisplay,
                    "@IsOptionLiscenseInfoDisplay", isOptionLiscenseInfoDisplay, "@SortNumber", sortNumber,
                    "@StartDate", startDate, "@EndDate", endDate, "@UpdateUserID", updateUserID)
        End Sub

    End Class

End Namespace
