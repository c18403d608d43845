''' <summary>
''' Same as ConnectTestModel but for several servers sharing one user and password. DbServers stays
''' Nothing unless assigned.
''' </summary>
Public Class ConnectTestAllModel
    Inherits ResultModel

    ''' <summary>
    ''' DB Servers
    ''' </summary>
    Public Property DbServers As List(Of String)
    ''' <summary>
    ''' DB User
    ''' </summary>
    Public Property DbUserID As String
    ''' <summary>
    ''' DB Password
    ''' </summary>
    Public Property DbPassword As String
    ''' <summary>
    ''' Server Information
    ''' </summary>
    Public Property ServerInformation As String

End Class
