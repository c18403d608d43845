''' <summary>
''' Returns the AuthKey together with the selected group and the available groups.
''' </summary>
Public Class LoginModel
    Inherits ResultModel

    ''' <summary>
    ''' 認証キー
    ''' </summary>
    Public Property AuthKey As String
    ''' <summary>
    ''' グループID
    ''' </summary>
    Public Property GroupID As String
    ''' <summary>
    ''' グループ区分
    ''' </summary>
    Public Property GroupKbn As String
    ''' <summary>
    ''' グループ情報
    ''' </summary>
    Public Property Groups As List(Of GroupModel)

    ''' <summary>
    ''' Groups starts empty, so a login with no groups yields an empty list, not Nothing.
    ''' </summary>
    Public Sub New()
        Me.Groups = New List(Of GroupModel)()
    End Sub

End Class
