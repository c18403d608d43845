Imports Jalnorex.Pap05.Framework.UI
Imports Microsoft.Win32

Public Class FunctionControlTests
    Implements IDisposable

    ''' <summary>Records every F and SF event the bar raises, by name.</summary>
    Private Class Recorder
        ''' <summary>
        ''' Each event gets its own Recorder holding that event's name, and all of them append to
        ''' the one shared log.
        ''' </summary>
        Private ReadOnly name As String
        Private ReadOnly log As List(Of String)
        Public Sub New(ByVal name As String, ByVal log As List(Of String))
            Me.name = name
            Me.log = log
        End Sub
        Public Sub Hit()
            log.Add(name)
        End Sub
    End Class

    ''' <summary>
    ''' The form, the bar and the event log are rebuilt for each test, so no state carries over from
    ''' one test to the next.
    ''' </summary>
    Private ReadOnly form As New TestForm()
    Private ReadOnly bar As New JalnorexFunctionControl()
    Private ReadOnly events As New List(Of String)

    Public Sub New()
        ' The right-Ctrl setting is reset to 0 before the bar is built, so it starts with that
        ' mapping off; Dispose resets it again.
        SetRightControl(0)
        form.ClientSize = New Drawing.Size(700, 120)
        form.StartPosition = FormStartPosition.Manual
        form.Location = New Drawing.Point(20, 20)
        form.Controls.Add(bar)
        ' Only events declared on JalnorexFunctionControl itself are hooked, not the inherited
        ' Control events; "F2KeyDown" is logged as "F2" and "SF2KeyDown" as "SF2".
        For Each ev In GetType(JalnorexFunctionControl).GetEvents().Where(Function(x) x.DeclaringType Is GetType(JalnorexFunctionControl))
            Dim name = ev.Name.Replace("KeyDown", "")
            ev.AddEventHandler(bar, [Delegate].CreateDelegate(ev.EventHandlerType, New Recorder(name, events), "Hit"))
        Next
        ' F1 does not come through a bar event: help reaches the form as HelpRequested and is
        ' logged as "Help".
        AddHandler form.HelpRequested, Sub(s, e) events.Add("Help")
        bar.F2KeyText = "登録"
        bar.F5KeyText = "選択"
        bar.SF2KeyText = "一括"
        bar.SF5Enabled = False
        form.Show()
        form.Activate()
        ' The window is focused through XDo by its handle, so the key presses that XDo sends later
        ' reach this form.
        XDo("windowfocus " & form.Handle.ToInt64())
        Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Shift and right Ctrl are released here, so a test that fails while holding them does not
        ' leave them down for the next test.
        XDo("keyup shift Control_R")
        form.Dispose()
        SetRightControl(0)
    End Sub

    Private Shared Sub SetRightControl(ByVal value As Integer)
        Using key = Registry.CurrentUser.CreateSubKey("Software\Jalnorex\Pap05\EPapInputControl")
            key.SetValue("RightControlKeyReplace", value.ToString())
        End Using
    End Sub

    Private Function Button(ByVal n As Integer) As JalnorexFunctionButton
        Return Find(Of JalnorexFunctionButton)(bar, "F" & n)
    End Function

    ''' <summary>The caption the button painted last.</summary>
    Private Function Caption(ByVal n As Integer) As String
        Dim b = Button(n)
        ' Refresh forces a repaint, so the field holds the text painted for the current shift
        ' state.
        b.Refresh()
        Return CStr(GetType(JalnorexFunctionButton).GetField("m_ButtonText", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(b))
    End Function

    <Fact>
    Public Sub Bar_ShowsCaptions_RaisesKeysFromKeyboardAndClicks_AndSharesWidthInTwelve()
        ' F1's caption comes from the bar itself; F3 and F4 were given no text, so they paint
        ' empty.
        Assert.Equal({"ヘルプ", "登録", "", "", "選択"}, {Caption(1), Caption(2), Caption(3), Caption(4), Caption(5)})

        form.Press(Keys.F2)
        form.Press(Keys.F12)
        form.Press(Keys.Shift Or Keys.F2)
        form.Press(Keys.Shift Or Keys.F5)    ' SF5 is disabled
        form.Press(Keys.F5)
        ' The disabled SF5 key is dropped, and the other events keep the order in which the keys
        ' were pressed.
        Assert.Equal({"F2", "F12", "SF2", "F5"}, events)

        events.Clear()
        ClickOn(Button(5))
        ClickOn(Button(1))
        ClickOn(Button(3))     ' no caption: disabled
        Assert.Equal({"F5", "Help"}, events)

        ' The buttons start at x = 4 and sit side by side with no gaps; a display width of 700
        ' would give (700 − 6) \ 12 = 57, which puts F12 at 4 + 57 × 11 = 631.
        Dim width = (bar.DisplayRectangle.Width - 4 - 2) \ 12
        For n = 1 To 12
            Assert.Equal(width, Button(n).Width)
            Assert.Equal(4 + width * (n - 1), Button(n).Left)
        Next
    End Sub

    <Fact>
    Public Sub Shift_SwapsCaptionsAndEnabledFlags_ByKeyDownAndByPoll_AndDeactivateRestores()
        ' Shift on its own (the Shift modifier plus ShiftKey) swaps in the SF captions and enabled
        ' flags: F2 shows SF2's text, while F5 shows SF5's empty text and is disabled.
        form.Press(Keys.Shift Or Keys.ShiftKey)
        Assert.Equal({"一括", ""}, {Caption(2), Caption(5)})
        Assert.False(Button(5).Enabled)
        ' Losing activation puts the unshifted captions back, even though no Shift key-up arrived.
        form.Deactivated()
        Assert.Equal({"登録", "選択"}, {Caption(2), Caption(5)})

        ' The timer polls the real key state while the form is active.
        Assert.Same(form, Form.ActiveForm)
        XDo("keydown shift")
        ' Pump lets the bar's timer tick, so the caption follows the real Shift state that XDo
        ' set.
        Pump()
        Assert.Equal("一括", Caption(2))
        XDo("keyup shift")
        Pump()
        Assert.Equal("登録", Caption(2))
        ' Shift on its own, by key-down or by poll, never raises a key event.
        Assert.Empty(events)
    End Sub

    <Fact>
    Public Sub DisabledKeysAndKeysUnderAModalChild_RaiseNothing()
        ' With F2 disabled, neither the key nor a click on its button raises F2.
        bar.F2Enabled = False
        form.Press(Keys.F2)
        form.Press(Keys.F4)    ' disabled from the start
        form.Press(Keys.F1)    ' the F1 key itself does nothing unshifted
        ClickOn(Button(2))
        Assert.Empty(events)

        bar.F2Enabled = True
        Using child As New Form()
            ' The key is pressed on the owner while the modal child is up, and it must be ignored;
            ' the child closes itself, so ShowDialog returns.
            AddHandler child.Shown, Sub()
                                        form.Press(Keys.F2)
                                        child.Close()
                                    End Sub
            child.ShowDialog(form)
        End Using
        Assert.Empty(events)
        ' Once the child is gone, the same key reaches the bar again.
        form.Press(Keys.F2)
        Assert.Equal({"F2"}, events)
    End Sub

    <Fact>
    Public Sub RightCtrlKeyItself_SendsF10_OnlyWhenTheSettingAllowsIt_AndKeysHeldWithItDoNot()
        ' The real right Ctrl is held down through XDo, so the bar can tell it from left Ctrl;
        ' with the setting at 0 it still raises nothing.
        XDo("keydown Control_R")
        form.Press(Keys.Control Or Keys.ControlKey)
        Assert.Empty(events)

        ' The bar is not rebuilt, so the new setting takes effect on a bar that already exists.
        SetRightControl(1)
        form.Press(Keys.Control Or Keys.ControlKey)
        ' Neither Ctrl+C nor the right Ctrl press that goes with it logs anything, and Ctrl+F2
        ' logs a plain "F2".
        form.Press(Keys.Control Or Keys.C)     ' a copy shortcut under right Ctrl
        form.Press(Keys.Control Or Keys.F2)
        XDo("keyup Control_R")
        ' After right Ctrl is released, the same Ctrl press counts as left Ctrl and logs nothing,
        ' so only F10 and F2 remain in the log.
        form.Press(Keys.Control Or Keys.ControlKey)    ' left Ctrl
        Assert.Equal({"F10", "F2"}, events)
    End Sub

End Class
