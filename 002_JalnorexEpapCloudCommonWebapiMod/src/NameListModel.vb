''' <summary>
''' 名称⼀覧取得モデル
''' </summary> 
Public Class NameListModel
    Inherits CommonResultModel

    ''' <summary>
    ''' 名称リスト
    ''' </summary>
    Public Property CodeNames As New List(Of CodeName)

    ''' <summary>
    ''' 名称
    ''' </summary>
    Public Class CodeName
        ''' <summary>
        ''' コード
        ''' </summary>
        Public Property CodeNumber As String

        ''' <summary>
        ''' 名称
        ''' </summary> 
        Public Property CodeName As String
    End Class

End Class
