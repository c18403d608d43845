''' <summary>
''' 画面の基底クラス
''' </summary>
Public Class FormBase
    Inherits Form

    ''' <summary>
    ''' モーダルの子画面が表示中かどうか
    ''' </summary>
    Public ReadOnly Property HasModal() As Boolean
        Get
            ' True when any other open form is shown modally and is still visible. The form itself
            ' is excluded, so a FormBase shown modally does not count itself.
            Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f IsNot Me AndAlso f.Modal AndAlso f.Visible)
        End Get
    End Property

    ''' <summary>
    ''' 画面のヘルプ要求(HelpRequested)を発生させる
    ''' </summary>
    Friend Sub RaiseHelpRequested()
        ' The current mouse position is used as the help point, so handlers get the pointer
        ' location rather than a control location.
        Me.OnHelpRequested(New HelpEventArgs(Cursor.Position))
    End Sub

End Class
