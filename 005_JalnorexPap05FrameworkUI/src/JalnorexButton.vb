''' <summary>
''' 共通ボタン
''' </summary>
Public Class JalnorexButton
    Inherits Infragistics.Win.Misc.UltraButton

    ''' <summary>ボタンの背景色</summary>
    Public Property BackColorInternal() As Color
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As Color)
            ' Passes straight through to BackColor and keeps no separate value.
            Me.BackColor = value
        End Set
    End Property

    ''' <summary>Enterキーでクリックする(Falseの場合は次の項目へ移動する)</summary>
    Public Property ExecuteEnterClick() As Boolean = True

    ''' <summary>Shift+Enterキーで前の項目へ移動する</summary>
    Public Property MoveShiftEnter() As Boolean

    ''' <summary>
    ''' Intercepts Enter and Shift+Enter before the base button handles them. Other keys, and these
    ''' two when their option is off, go to the base unchanged.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter AndAlso Not Me.ExecuteEnterClick Then
            ' Returns whether focus moved. When it did, the key counts as handled and the button
            ' is not clicked.
            Return Me.SelectNextFocus(True)
        End If
        ' Keys.Shift Or Keys.Enter matches Shift+Enter exactly, so Ctrl+Shift+Enter falls through
        ' to the base.
        If keyData = (Keys.Shift Or Keys.Enter) AndAlso Me.MoveShiftEnter Then
            Return Me.SelectNextFocus(False)
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Function SelectNextFocus(ByVal forward As Boolean) As Boolean
        Dim form As Form = Me.FindForm()
        ' Moves among tab stops only, descends into nested containers and wraps past the last
        ' control. A button not placed on a form returns False, which leaves the key unhandled.
        Return form IsNot Nothing AndAlso form.SelectNextControl(Me, forward, True, True, True)
    End Function

End Class
