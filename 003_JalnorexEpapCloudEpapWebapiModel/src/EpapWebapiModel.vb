''' <summary>
''' システムメンテナンス状態
''' </summary>
Public Class MaintenanceModel
    Inherits ResultModel
    ''' <summary>
    ''' 状態
    ''' </summary>
    ''' <returns></returns>
    Public Property Status As MaintenanceStatus
    ''' <summary>
    ''' ステータスを取得/設定する
    ''' </summary>
    Public Enum MaintenanceStatus
        ''' <summary>なし</summary>
        None
        ''' <summary>前日</summary>
        PreviousDate
        ''' <summary>実行中</summary>
        Execute
    End Enum
    ''' <summary>
    ''' 開始日
    ''' </summary>
    ''' <returns></returns>
    Public Property StartDate As DateTime
    ''' <summary>
    ''' 終了日
    ''' </summary>
    ''' <returns></returns>
    Public Property EndDate As DateTime
    ''' <summary>
    ''' 残り時間
    ''' </summary>
    ''' <returns></returns>
    Public Property RemainingTime As Integer
End Class
''' <summary>
''' グループ情報用クラス
''' </summary>
Public Class GroupModel
    Inherits ResultModel
    ''' <summary>
    ''' グループID
    ''' </summary>
    ''' <returns></returns>
    Public Property GroupID As String
    ''' <summary>
    ''' グループ区分
    ''' </summary>
    ''' <returns></returns>
    Public Property GroupKbn As String
    ''' <summary>
    ''' グループ名
    ''' </summary>
    ''' <returns></returns>
    Public Property GroupName As String
    ''' <summary>
    ''' グループ名読み仮名
    ''' </summary>
    ''' <returns></returns>
    Public Property GroupNameRuby As String
End Class
