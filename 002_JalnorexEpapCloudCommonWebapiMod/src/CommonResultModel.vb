''' <summary>
''' Carries a return code and message; new instances start with code "00" and an empty message.
''' </summary>
Public Class CommonResultModel
    Public Sub New()
        ReturnCode = "00"
        ReturnMessage = String.Empty
    End Sub
    Public Property ReturnCode As String
    Public Property ReturnMessage As String
End Class
