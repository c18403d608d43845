''' <summary>
''' ユーザー設定_訪問先に紐付け情報持ったユーザー用モデル
''' </summary>
Public Class UserSetteiModel
    Inherits ResultModel

    ''' <summary>
    ''' 職員内部ID
    ''' </summary>
    ''' <returns></returns>
    Public Property InternalID As Integer

    ''' <summary>
    ''' グループID
    ''' </summary>
    ''' <returns></returns>
    Public Property GroupID As String

    ''' <summary>
    ''' ログインフラグ
    ''' </summary>
    ''' <returns></returns>
    Public Property LoginFlg As Boolean

    ''' <summary>
    ''' 職員名
    ''' </summary>
    ''' <returns></returns>
    Public Property UserName As String

    ''' <summary>
    ''' 職員名略称
    ''' </summary>
    ''' <returns></returns>
    Public Property UserNameRyakusyo As String

    ''' <summary>
    ''' 管理者者権限
    ''' </summary>
    ''' <returns></returns>
    Public Property AdminiPermission As Boolean

    ''' <summary>
    ''' 訪問者
    ''' </summary>
    ''' <returns></returns>
    Public Property KomonsakiUser As Boolean
    ''' <summary>
    ''' 経理管理
    ''' </summary>
    ''' <returns></returns>
    Public Property KeiriKbn As String

End Class
''' <summary>
''' ユーザー設定_訪問先に紐付け情報持ったユーザーリスト用モデル
''' </summary>
Public Class UserSetteiListModel
    Inherits ResultModel

    Public Sub New()
        ' Created in the constructor so Users is never Nothing on a new instance. A result
        ' with no users still has an empty list that callers can count or add to.
        Users = New List(Of UserSetteiModel)()
    End Sub
    Public Property LoginGroupID As String
    ''' <summary>
    ''' ユーザーリスト
    ''' </summary>
    ''' <returns></returns>
    Public Property Users As List(Of UserSetteiModel)
End Class

''' <summary>
''' グループ情報用クラス
''' </summary>
Public Class GroupInfoModel
    Inherits ResultModel

    ''' <summary>
    ''' The upper-case names are the member names server and clients share. Renaming one changes
    ''' the data format on both sides.
    ''' </summary>
    Public Property GROUP_ID As String
    Public Property GROUP_NAME As String
    Public Property GROUP_NAME_RUBY As String
    Public Property ADDRESS1 As String
    Public Property ADDRESS2 As String
    Public Property TEL As String
    Public Property FAX As String
    Public Property EMAIL As String
    Public Property USERNAME As String
End Class

''' <summary>
''' トライアル申込用クラス
''' </summary>
Public Class TrialModel
    Inherits ResultModel
    ''' <summary>
    ''' メール・アドレス
    ''' </summary>
    ''' <returns></returns>
    Public Property MailAddress As String

    ''' <summary>
    ''' 事業所名
    ''' </summary>
    ''' <returns></returns>
    Public Property OfficeName As String
    ''' <summary>
    ''' 担当者名
    ''' </summary>
    ''' <returns></returns>
    Public Property TantouName As String

    ''' <summary>
    ''' ユーザー名
    ''' </summary>
    ''' <returns></returns>
    Public Property UserID As String

    ''' <summary>
    ''' パスワード
    ''' </summary>
    ''' <returns></returns>
    Public Property Password As String
End Class

''' <summary>
''' メンバーの更新
''' </summary>
Public Class UpdateUserModel
    ''' <summary>
    ''' Unlike the other models here, this class does not inherit ResultModel, so it carries
    ''' none of ResultModel's members.
    ''' </summary>
    Public Property GroupID As String
    Public Property MemberID As String
    Public Property InternalID As Integer

    Public Property EmployeeNumber As String

    Public Property MemberName As String
    ''' <summary>
    ''' メンバー名ルビ
    ''' </summary>
    ''' <returns></returns>
    Public Property MemberNameRuby As String
    ''' <summary>
    ''' 性別
    ''' </summary>
    ''' <returns></returns>
    Public Property Sex As String

    ''' <summary>
    ''' 認証
    ''' </summary>
    ''' <returns></returns>
    Public Property MemberAuthFlg As String
End Class

''' <summary>
''' ログイン履歴クラス
''' </summary>
Public Class LoginHistoryModel
    Inherits ResultModel

    ''' <summary>
    ''' The spelling Historys is the member name callers bind to, so renaming it changes the
    ''' shape of the shared model.
    ''' </summary>
    Public Property Historys As List(Of LoginHistory)

    Public Sub New()
        ' Created in the constructor so Historys is never Nothing on a new instance. An empty
        ' history is an empty list, not a null.
        Historys = New List(Of LoginHistory)()
    End Sub
End Class

''' <summary>
''' ログインしたグループに所属するメンバーのIDも含むモデル
''' </summary>
Public Class LoginHistory
    ''' <summary>
    ''' セレクト業者のグループID
    ''' </summary>
    ''' <returns></returns>
    Public Property LoginGroupID As String
    ''' <summary>
    ''' セレクト業者のグループ名称
    ''' </summary>
    ''' <returns></returns>
    Public Property LoginGroupName As String
    ''' <summary>
    ''' ログインユーザー
    ''' </summary>
    ''' <returns></returns>
    Public Property LoginUserID As String
    ''' <summary>
    ''' ログインユーザー名
    ''' </summary>
    ''' <returns></returns>
    Public Property LoginUserName As String
    ''' <summary>
    ''' ログイン開始時間
    ''' </summary>
    ''' <returns></returns>
    Public Property StartTime As DateTime
    ''' <summary>
    ''' ログイン終了時間
    ''' </summary>
    ''' <returns></returns>
    Public Property EndTime As DateTime
    ''' <summary>
    ''' ユーザー種類
    ''' </summary>
    ''' <returns></returns>
    Public Property UserType As String
    ''' <summary>
    ''' 訪問先ID
    ''' </summary>
    ''' <returns></returns>
    Public Property KomonsakiID As String
    ''' <summary>
    ''' 訪問先名称
    ''' </summary>
    ''' <returns></returns>
    Public Property KomonsakiName As String

    ''' <summary>
    ''' Every string starts as String.Empty rather than Nothing, so code reading a record that
    ''' was never filled in gets empty text instead of a null reference.
    ''' </summary>
    Public Sub New()
        LoginGroupID = String.Empty
        LoginGroupName = String.Empty
        LoginUserID = String.Empty
        LoginUserName = String.Empty
        ' MinValue is already the default for a DateTime. Setting it here makes explicit that
        ' an unset start or end time reads as MinValue.
        StartTime = DateTime.MinValue
        EndTime = DateTime.MinValue
        UserType = String.Empty
        KomonsakiID = String.Empty
        KomonsakiName = String.Empty
    End Sub
End Class
