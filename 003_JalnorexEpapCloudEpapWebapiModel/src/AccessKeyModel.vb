''' <summary>
''' Carries the database server, database name and sign-in details together with the inherited
''' ResultModel fields.
''' </summary>
Public Class AccessKeyModel
    Inherits ResultModel

    ''' <summary>
    ''' データベースサーバー名
    ''' </summary>
    Public Property ServerName As String
    ''' <summary>
    ''' データベース名
    ''' </summary>
    Public Property DBName As String
    ''' <summary>
    ''' ユーザID
    ''' </summary>
    Public Property UserID As String
    ''' <summary>
    ''' パスワード
    ''' </summary>
    Public Property Password As String

End Class
