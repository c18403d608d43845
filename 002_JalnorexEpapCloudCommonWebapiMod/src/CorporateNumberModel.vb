''' <summary>
''' 適格請求書発行事業者番号モデル
''' </summary>
Public Class CorporateNumberModel
    Inherits CommonResultModel

    ''' <summary>
    ''' 法⼈番号
    ''' </summary>
    Public Property CorporateNumber As String

    ''' <summary>
    ''' 処理区分
    ''' </summary>
    Public Property Process As String

    '''<summary>
    ''' 処理区分名称
    ''' </summary>
    Public Property ProcessName As String

    ''' <summary>
    ''' 訂正区分
    ''' </summary>
    Public Property Correct As String

    ''' <summary>
    ''' 訂正区分名称
    ''' </summary>
    Public Property CorrectName As String

    ''' <summary>
    ''' 更新年月⽇時
    ''' </summary>
    Public Property UpdateDate As String

    ''' <summary>
    ''' 変更年月⽇
    ''' </summary>
    Public Property ChangeDate As String

    ''' <summary>
    ''' 商号⼜は名称
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' 商号⼜は名称イメージ⽀援情報(ID)
    ''' </summary>
    Public Property NameImageId As String

    ''' <summary>
    ''' 法⼈種別
    ''' </summary>
    Public Property Kind As String

    ''' <summary>
    ''' 法⼈種別名称
    ''' </summary>
    Public Property KindName As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地（都道府県名）
    ''' </summary>
    Public Property PrefectureName As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地（市区町村名）
    ''' </summary>
    Public Property CityName As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地（丁⽬番地等）
    ''' </summary>
    Public Property StreetNumber As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地イメージ⽀援情報(ID)
    ''' </summary>
    Public Property AddressImageId As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地(都道府県コード)
    ''' </summary>
    Public Property PrefectureCode As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地(市区町村コード)
    ''' </summary>
    Public Property CityCode As String

    ''' <summary>
    ''' 郵便番号
    ''' </summary>
    Public Property PostCode As String

    ''' <summary>
    ''' 本店⼜は主たる事務所の所在地
    ''' </summary>
    Public Property Address As String

    ''' <summary>
    ''' 国外所在地
    ''' </summary>
    Public Property AddressOutside As String

    ''' <summary>
    ''' 国外所在地イメージ⽀援情報(ID)
    ''' </summary>
    Public Property AddressOutsideImageId As String

    ''' <summary>
    ''' 登録⽇⼜は変更⽇
    ''' </summary>
    Public Property CloseDate As String

    ''' <summary>
    ''' 登録取消事由等
    ''' </summary>
    Public Property CloseCause As String

    ''' <summary>
    ''' 登録取消事由等名称
    ''' </summary>
    Public Property CloseCauseName As String

    ''' <summary>
    ''' 承継法⼈番号
    ''' </summary>
    Public Property SuccessorCorporateNumber As String

    ''' <summary>
    ''' 変更事由等
    ''' </summary>
    Public Property ChangeCause As String

    ''' <summary>
    ''' 法⼈番号指定（変更）年⽉⽇
    ''' </summary>
    Public Property AssignmentDate As String

End Class
