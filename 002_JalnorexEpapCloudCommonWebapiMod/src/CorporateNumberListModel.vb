''' <summary>
''' 法⼈番号⼀覧照会モデル
''' </summary>
Public Class CorporateNumberListModel
    Inherits CommonResultModel

    ''' <summary>
    ''' 総件数
    ''' </summary>
    Public Property AllCount As Integer

    ''' <summary>
    ''' 法⼈番号リスト
    ''' </summary>
    Public Property CorporateNumbers As New List(Of CorporateNumber)

    ''' <summary>
    ''' 法人番号
    ''' </summary>
    Public Class CorporateNumber
        ''' <summary>
        ''' 法⼈番号
        ''' </summary>
        Public Property CorporateNumber As String

        ''' <summary>
        ''' 商号⼜は名称
        ''' </summary>
        Public Property Name As String

        ''' <summary>
        ''' 本店⼜は主たる事務所の所在地
        ''' </summary>
        Public Property Address As String

        ''' <summary>
        ''' 国外所在地
        ''' </summary>
        Public Property AddressOutside As String

        ''' <summary>
        ''' 処理区分
        ''' </summary>
        Public Property ProcessName As String

    End Class

End Class
