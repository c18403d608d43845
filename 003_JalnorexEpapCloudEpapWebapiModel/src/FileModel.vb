''' <summary>
''' ファイル情報
''' </summary>
Public Class FileModel
    Inherits ResultModel

    ''' <summary>
    ''' 区分
    ''' </summary>
    Public Property Division As String
    ''' <summary>
    ''' ファイル名
    ''' </summary>
    Public Property FileName As String
    ''' <summary>
    ''' フルパス
    ''' </summary>
    Public Property FullName As String
    ''' <summary>
    ''' ファイルバージョン
    ''' </summary>
    Public Property FileVersion As String
    ''' <summary>
    ''' タイムスタンプ
    ''' </summary>
    Public Property TimeStamp As DateTime
    ''' <summary>
    ''' ファイルサイズ
    ''' </summary>
    Public Property Length As Long

End Class

''' <summary>
''' ファイル情報一覧
''' </summary>
Public Class FileListModel
    Inherits ResultModel

    ''' <summary>
    ''' ファイル情報一覧
    ''' </summary>
    Public Property Files As List(Of FileModel)

    ''' <summary>
    ''' Files starts as an empty list, so callers can add or loop without a Nothing check unless
    ''' something later assigns Nothing.
    ''' </summary>
    Public Sub New()
        Me.Files = New List(Of FileModel)()
    End Sub

End Class
