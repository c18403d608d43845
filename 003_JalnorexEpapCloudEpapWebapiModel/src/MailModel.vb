''' <summary>
''' Does not inherit ResultModel, so it carries no result fields. It holds only the addresses,
''' subject and content.
''' </summary>
Public Class MailModel
    ''' <summary>
    ''' MailFrom
    ''' </summary>
    Public Property MailFrom As String
    ''' <summary>
    ''' MailTo
    ''' </summary>
    Public Property MailTo As String
    ''' <summary>
    ''' MailCC
    ''' </summary>
    Public Property MailCC As String
    ''' <summary>
    ''' Subject
    ''' </summary>
    Public Property Subject As String
    ''' <summary>
    ''' Content
    ''' </summary>
    Public Property Content As String

End Class
