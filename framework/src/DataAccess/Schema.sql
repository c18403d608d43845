-- Tables of the Pap05DB database used by the data-access classes (Jalnorex.Pap05.Framework.DataAccess).
-- Plain T-SQL that SQL Server and its stand-in both run; statements end with a semicolon.

-- ユーザー情報
CREATE TABLE USR_USER (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    UserName NVARCHAR(30) NULL,
    UserNameRyakusyo NVARCHAR(10) NULL,
    Password NVARCHAR(50) NULL,
    AdminiPermission BIT NOT NULL DEFAULT 0,
    KomonsakiUserKbn BIT NOT NULL DEFAULT 0,
    WindowsAccount NVARCHAR(50) NULL,
    WindowsPassword NVARCHAR(50) NULL,
    KeiriSystemKbn INT NOT NULL DEFAULT 0,
    InternalID INT NOT NULL DEFAULT 0,
    PRIMARY KEY (JimushoID, UserID)
);

-- ユーザー権限(ユーザー認証画面の顧問先・機能のチェック)
CREATE TABLE USR_PERMISSION (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    KomonsakiPermission BIT NOT NULL DEFAULT 0,
    FuncPermission BIT NOT NULL DEFAULT 0,
    PRIMARY KEY (JimushoID, UserID)
);

-- 事務所ユーザー-顧問先割り当て
CREATE TABLE USR_SUPPLYORDER (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    SupplyOrderFlg BIT NOT NULL DEFAULT 0,
    SupplyOrderCode NVARCHAR(20) NULL,
    SupplyOrderName NVARCHAR(50) NULL,
    PRIMARY KEY (JimushoID, UserID)
);

-- ヒロバログイン情報
CREATE TABLE USR_HIROBALOGIN (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    HirobaMemberSetting INT NOT NULL DEFAULT 0,
    HirobaUserID NVARCHAR(50) NULL,
    HirobaPassword NVARCHAR(50) NULL,
    PRIMARY KEY (JimushoID, UserID)
);

-- サブシステム使用権限
CREATE TABLE USR_SUBSYSTEMPERMISSION (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    SubSystemID NVARCHAR(10) NOT NULL,
    UpdateUserID NVARCHAR(20) NULL,
    PRIMARY KEY (JimushoID, UserID, SubSystemID)
);

-- ログイン中の端末
CREATE TABLE LoginUser (
    JimushoID NVARCHAR(20) NOT NULL,
    TerminalGuid NVARCHAR(40) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    TerminalName NVARCHAR(50) NULL,
    LoginAccount NVARCHAR(50) NULL,
    LoginTime DATETIME NOT NULL,
    PollingTime DATETIME NOT NULL,
    PRIMARY KEY (JimushoID, TerminalGuid)
);

-- モバイルで使用中のユーザー
CREATE TABLE MOB_LOGINUSER (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    PRIMARY KEY (JimushoID, UserID)
);

-- 排他・予約情報
CREATE TABLE CMM_EXCLUSION (
    JimushoID NVARCHAR(20) NOT NULL,
    ExclusionKey NVARCHAR(100) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    PRIMARY KEY (JimushoID, ExclusionKey)
);

-- バックアップ実行中
CREATE TABLE BackupInfo (
    JimushoID NVARCHAR(20) NOT NULL PRIMARY KEY,
    ExecutionChk BIT NOT NULL DEFAULT 0
);

-- システム情報
CREATE TABLE Systeminfo (
    JimushoID NVARCHAR(20) NOT NULL PRIMARY KEY,
    ePAPSetupFlg BIT NOT NULL DEFAULT 0,
    DwldSetupFlg BIT NOT NULL DEFAULT 0,
    RemoteKbn NVARCHAR(1) NULL,
    NkyuyoSystemKbn NVARCHAR(2) NULL,
    KomonsakiLicenseCount INT NOT NULL DEFAULT 0,
    KomonsakiLicenseStartDate DATETIME NULL,
    KomonsakiLicenseEndDate DATETIME NULL
);

-- 自社システム情報
CREATE TABLE SYS_ZAISYSTEMINFO (
    JimushoID NVARCHAR(20) NOT NULL PRIMARY KEY,
    SystemKbn NVARCHAR(2) NULL,
    SystemName NVARCHAR(50) NULL,
    Option1 BIT NOT NULL DEFAULT 0, Option1EndDate DATETIME NULL,
    Option2 BIT NOT NULL DEFAULT 0, Option2EndDate DATETIME NULL,
    Option3 BIT NOT NULL DEFAULT 0, Option3EndDate DATETIME NULL,
    Option4 BIT NOT NULL DEFAULT 0, Option4EndDate DATETIME NULL,
    Option5 BIT NOT NULL DEFAULT 0, Option5EndDate DATETIME NULL
);

-- システム制御(サブシステム別ライセンス)
CREATE TABLE SYS_SYSTEMCONTROL (
    JimushoID NVARCHAR(20) NOT NULL,
    SubSystemID NVARCHAR(10) NOT NULL,
    SubSystemName NVARCHAR(50) NULL,
    LicenseCount INT NOT NULL DEFAULT 0,
    StartDate DATETIME NULL,
    EndDate DATETIME NULL,
    PRIMARY KEY (JimushoID, SubSystemID)
);

-- オプションライセンス
CREATE TABLE OPT_LICENCE (
    JimushoID NVARCHAR(20) NOT NULL,
    OptionKbn NVARCHAR(1) NOT NULL,
    SubSystemID NVARCHAR(10) NOT NULL,
    OptionLicenseID NVARCHAR(10) NOT NULL,
    SubSystemName NVARCHAR(50) NULL,
    SubSystemSortNumber INT NOT NULL DEFAULT 0,
    OptionLicenseName NVARCHAR(50) NULL,
    IsVersionInfoDisplay BIT NOT NULL DEFAULT 0,
    IsOptionLiscenseInfoDisplay BIT NOT NULL DEFAULT 0,
    SortNumber INT NOT NULL DEFAULT 0,
    StartDate DATETIME NULL,
    EndDate DATETIME NULL,
    UpdateUserID NVARCHAR(20) NULL,
    PRIMARY KEY (JimushoID, SubSystemID, OptionLicenseID)
);

-- メッセージ掲示板の宛先ユーザー
CREATE TABLE MSG_INFOUSER (
    JimushoID NVARCHAR(20) NOT NULL,
    InfoID INT NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    PRIMARY KEY (JimushoID, InfoID, UserID)
);

-- サイドメニュー
CREATE TABLE CMM_SIDEMENUINFO (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    MenuID NVARCHAR(20) NOT NULL,
    SortNo INT NOT NULL DEFAULT 0,
    UpdateUserID NVARCHAR(20) NULL,
    PRIMARY KEY (JimushoID, UserID, MenuID)
);

-- 帳票の印刷項目設定
CREATE TABLE PRT_ITEMSETTING (
    JimushoID NVARCHAR(20) NOT NULL,
    UserID NVARCHAR(20) NOT NULL,
    FormID NVARCHAR(20) NOT NULL,
    ItemSetting NVARCHAR(400) NULL,
    PRIMARY KEY (JimushoID, UserID, FormID)
);
