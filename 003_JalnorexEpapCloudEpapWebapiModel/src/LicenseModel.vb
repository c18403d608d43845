''' <summary>
''' Each option flag has its own end date. An end date left unset holds Date.MinValue, which
''' compares as earlier than any real date.
''' </summary>
Public Class LicenseModel
    Inherits ResultModel

    ''' <summary>
    ''' 徴収決裁区分("0"：なし、"1"：あり)
    ''' </summary>
    Public Property NkyuyoSystemKbn As String

    ''' <summary>
    ''' 高速検索ライセンス：同時ユーザー数
    ''' </summary>
    Public Property KomonsakiLicenseCount As Integer
    ''' <summary>
    ''' 高速検索ライセンス：利用開始日
    ''' </summary>
    Public Property KomonsakiLicenseStartDate As Date
    ''' <summary>
    ''' 高速検索ライセンス：有効期限
    ''' </summary>
    Public Property KomonsakiLicenseEndDate As Date
    ''' <summary>
    ''' システムライセンス以外の各種機能ライセンス(「1：無料体験」「2：フル機能体験」「3：トライアル利用」「99：システム指定の有償ライセンス」)
    ''' </summary>
    Public Property IsFreeLicense As Boolean
    ''' <summary>
    ''' システムライセンス区分
    ''' </summary>
    Public Property SystemKbn As String
    ''' <summary>
    ''' システムライセンス名
    ''' </summary>
    Public Property SystemName As String
    ''' <summary>
    ''' オプションライセンス1：システムメニュー登録の取消／貼付について
    ''' </summary>
    Public Property Option1 As Boolean
    ''' <summary>
    ''' オプションライセンス1：有効期限
    ''' </summary>
    Public Property Option1EndDate As Date
    ''' <summary>
    ''' オプションライセンス2：詳細検索情報から取り消しした解除シートのメニュー登録について
    ''' </summary>
    Public Property Option2 As Boolean
    ''' <summary>
    ''' オプションライセンス2：有効期限
    ''' </summary>
    Public Property Option2EndDate As Date
    ''' <summary>
    ''' オプションライセンス3：各種コントロールの表示/非表示について
    ''' </summary>
    Public Property Option3 As Boolean
    ''' <summary>
    ''' オプションライセンス3：有効期限
    ''' </summary>
    Public Property Option3EndDate As Date
    ''' <summary>
    ''' オプションライセンス4：特定の名寄せ票を対象とした添付ファイル/外部データ通知について
    ''' </summary>
    Public Property Option4 As Boolean
    ''' <summary>
    ''' オプションライセンス4：有効期限
    ''' </summary>
    Public Property Option4EndDate As Date
    'ここから追加_2015/11/11
    ''' <summary>
    ''' オプションライセンス5：子メニュー設定機能
    ''' </summary>
    Public Property Option5 As Boolean
    ''' <summary>
    ''' オプションライセンス5：有効期限
    ''' </summary>
    Public Property Option5EndDate As Date
    'ここまで追加_2015/11/11
    ''' <summary>
    ''' 各種コントロール表示非表示設定
    ''' </summary>
    Public Property SystemControls As List(Of SystemControlModel)
    ''' <summary>
    ''' オプションライセンス
    ''' </summary>
    Public Property OptionLicenses As List(Of OptionLicenseModel)

    ''' <summary>
    ''' Both lists start empty rather than Nothing, so a licence with no control settings or option
    ''' licences still gives empty collections to loop over.
    ''' </summary>
    Public Sub New()
        Me.SystemControls = New List(Of SystemControlModel)()
        Me.OptionLicenses = New List(Of OptionLicenseModel)()
    End Sub

End Class
