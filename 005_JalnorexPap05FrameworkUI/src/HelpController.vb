''' <summary>
''' ヘルプの制御
''' </summary>
Public NotInheritable Class HelpController

    ''' <summary>
    ''' A single shared instance is created on first use, and the private constructor prevents any
    ''' other instance.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As New HelpController

    Private Sub New()
    End Sub

    ''' <summary>項目ヘルプ中かどうか</summary>
    Public ReadOnly Property IsItemHelp() As Boolean

    ''' <summary>
    ''' 画面のヘルプを表示する(画面のHelpRequestedを発生させる)
    ''' </summary>
    Public Sub ShowFormHelp(ByVal form As FormBase)
        form.RaiseHelpRequested()
    End Sub

    ''' <summary>
    ''' 項目ヘルプモードにする
    ''' </summary>
    Public Sub SetItemHelpMode(ByVal form As Form)
        ' The flag lives on the shared instance, not on each form, so IsItemHelp stays True for
        ' every form until ClearItemHelpMode runs.
        _IsItemHelp = True
        form.Cursor = Cursors.Help
    End Sub

    ''' <summary>
    ''' 項目ヘルプモードを解除する
    ''' </summary>
    Public Sub ClearItemHelpMode(ByVal form As Form)
        _IsItemHelp = False
        ' Resets to the default cursor, discarding whatever cursor the form had before
        ' SetItemHelpMode.
        form.Cursor = Cursors.Default
    End Sub

End Class
