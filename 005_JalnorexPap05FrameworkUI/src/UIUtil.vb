''' <summary>
''' 画面共通処理
''' </summary>
Public NotInheritable Class UIUtil

    ''' <summary>
    ''' Private constructor, because the class offers only shared methods.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' エラーメッセージ(メッセージと例外の内容)を表示する
    ''' </summary>
    ''' <param name="showDetail">Trueの場合は例外の詳細(スタックトレース)も表示する</param>
    Public Shared Function ShowErrorMessage(ByVal message As String, ByVal ex As Exception, ByVal buttons As MessageBoxButtons,
                                            ByVal icon As MessageBoxIcon, ByVal showDetail As Boolean) As DialogResult
        Dim text As String = message
        If ex IsNot Nothing Then
            ' A blank line separates the message from the exception text. showDetail chooses
            ' ex.ToString, with type and stack trace, over ex.Message. With no exception, only the
            ' message is shown.
            text &= vbCrLf & vbCrLf & If(showDetail, ex.ToString(), ex.Message)
        End If
        ' The caption is the application's product name, and the button the user pressed is
        ' returned for the caller to act on.
        Return MessageBox.Show(text, Application.ProductName, buttons, icon)
    End Function

End Class
