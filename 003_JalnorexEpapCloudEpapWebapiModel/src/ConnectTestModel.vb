''' <summary>
''' Tests a single database server with one user ID and password.
''' </summary>
Public Class ConnectTestModel
    Inherits ResultModel

    ''' <summary>
    ''' DB Server
    ''' </summary>
    Public Property DbServer As String
    ''' <summary>
    ''' DB User
    ''' </summary>
    Public Property DbUserID As String
    ''' <summary>
    ''' DB Password
    ''' </summary>
    Public Property DbPassword As String

End Class
