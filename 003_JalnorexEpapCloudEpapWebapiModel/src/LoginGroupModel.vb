''' <summary>
''' Carries the result of a login-group lookup: group and user identifiers, a database server with
''' database names and credentials, the users and several file lists, a license, and menu-use flags,
''' along with the return code and message from ResultModel. The constructor creates all five lists
''' and the license as empty instances, so callers can add to them or read them without null checks.
''' </summary>
Public Class LoginGroupModel
    Inherits ResultModel

    ''' <summary>グループID</summary>
    Public Property GroupID As String

    ''' <summary>ログイングループID</summary>
    Public Property LoginGroupID As String

    ''' <summary>ログイングループ区分</summary>
    Public Property LoginGroupKbn As String

    ''' <summary>ログインユーザーID</summary>
    Public Property LoginUserID As String

    ''' <summary>上位グループの有無フラグ</summary>
    Public Property HasParent As Boolean

    ''' <summary>初回ログインフラグ</summary>
    Public Property IsFirstLogin As Boolean

    ''' <summary>PAP05DBのサーバ名</summary>
    Public Property DbServer As String

    ''' <summary>PAP05DB名</summary>
    Public Property Pap05dbName As String

    ''' <summary>PAP05LOGDB名</summary>
    Public Property Pap05logdbName As String

    ''' <summary>NMDB名</summary>
    Public Property NMDBName As String

    ''' <summary>NMLOGDB名</summary>
    Public Property NMLogDBName As String

    ''' <summary>共通DB名</summary>
    Public Property ShareDBName As String

    ''' <summary>DBユーザーID</summary>
    Public Property DbUserID As String

    ''' <summary>DBパスワード</summary>
    Public Property DbPassword As String

    ''' <summary>Users</summary>
    Public Property Users As List(Of UserModel)

    ''' <summary>アプリケーションファイルリスト</summary>
    Public Property ApplicationFlles As List(Of FileModel)

    ''' <summary>アプリケーション２ファイルリスト</summary>
    Public Property Application2Flles As List(Of FileModel)

    ''' <summary>DSSファイルリスト</summary>
    Public Property DssFlles As List(Of FileModel)

    ''' <summary>ヘルプファイルリスト</summary>
    Public Property HelpFiles As List(Of FileModel)

    ''' <summary>新ライセンス</summary>
    Public Property License As LicenseModel

    ''' <summary>プレミアムフラグ</summary>
    Public Property IsPremium As Boolean

    ''' <summary>法人メニューの利用フラグ</summary>
    Public Property UseHojinMenu As Boolean

    ''' <summary>個人メニューの利用フラグ</summary>
    Public Property UseKojinMenu As Boolean

    ''' <summary>年末調整メニューの利用フラグ</summary>
    Public Property UseNenmatsuMenu As Boolean

    ''' <summary>相続メニューの利用フラグ</summary>
    Public Property UseSozokuMenu As Boolean

    ''' <summary>
    ''' The implicit base constructor call runs first, so ReturnCode is already "00" and
    ''' ReturnMessage empty before these assignments. String properties such as GroupID and the
    ''' database names are not set here and stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.Users = New List(Of UserModel)
        Me.ApplicationFlles = New List(Of FileModel)
        Me.Application2Flles = New List(Of FileModel)
        Me.DssFlles = New List(Of FileModel)
        Me.HelpFiles = New List(Of FileModel)
        ' License starts as a new LicenseModel rather than Nothing, so its members can be read on
        ' a fresh instance.
        Me.License = New LicenseModel
        ' This assignment only restates the Boolean default of False.
        Me.IsPremium = False
        ' All four menu flags start as True, so every menu is allowed unless the code filling this
        ' object clears a flag.
        Me.UseHojinMenu = True
        Me.UseKojinMenu = True
        Me.UseNenmatsuMenu = True
        Me.UseSozokuMenu = True
    End Sub
End Class
