''' <summary>
''' LoginGroupID and GroupID are kept apart, so the signed-in group and the requested group can
''' differ. An unset ExpirationDate holds Date.MinValue.
''' </summary>
Public Class AuthModel
    Inherits ResultModel

    ''' <summary>
    ''' 認証キー
    ''' </summary>
    Public Property AuthKey As String
    ''' <summary>
    ''' ログイングループID
    ''' </summary>
    Public Property LoginGroupID As String
    ''' <summary>
    ''' ログインしようとしているグループID
    ''' </summary>
    Public Property GroupID As String
    ''' <summary>
    ''' ユーザID
    ''' </summary>
    Public Property UserID As String
    ''' <summary>
    ''' パスワード
    ''' </summary>
    Public Property Password As String
    ''' <summary>
    ''' 有効期限
    ''' </summary>
    Public Property ExpirationDate As Date

End Class
