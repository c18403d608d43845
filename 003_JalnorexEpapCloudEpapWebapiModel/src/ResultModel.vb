''' <summary>
''' Base for the result models here. New instances start with ReturnCode "00" and an empty
''' ReturnMessage.
''' </summary>
Public Class ResultModel
    ''' <summary>戻りコード</summary>
    Public Property ReturnCode As String

    ''' <summary>戻りメッセージ</summary>
    Public Property ReturnMessage As String

    Public Sub New()
        Me.ReturnCode = "00"
        Me.ReturnMessage = String.Empty
    End Sub
End Class
