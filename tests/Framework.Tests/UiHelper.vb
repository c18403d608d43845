Imports System.Diagnostics
Imports Jalnorex.Pap05.Framework.UI

''' <summary>A form of the program's kind whose key and activation events a test can raise.</summary>
Public Class TestForm
    Inherits FormBase

    ''' <summary>
    ''' Calls the form's own OnKeyDown directly, so FormBase key handling runs without real keyboard
    ''' focus or input.
    ''' </summary>
    Public Sub Press(ByVal keyData As Keys)
        Me.OnKeyDown(New KeyEventArgs(keyData))
    End Sub

    Public Sub Deactivated()
        Me.OnDeactivate(EventArgs.Empty)
    End Sub
End Class

''' <summary>Real keyboard and mouse under X (xdotool), and the message loop.</summary>
Public Module UiHelper

    ''' <summary>
    ''' Processes queued window messages every 10 ms until the time has passed; the body runs at
    ''' least once, even for zero milliseconds.
    ''' </summary>
    Public Sub Pump(Optional ByVal milliseconds As Integer = 300)
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < milliseconds
    End Sub

    Public Sub XDo(ByVal args As String)
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            ' Waits at most five seconds, then kills xdotool so a stuck call cannot stall the
            ' tests; the exit code is not checked.
            If Not p.WaitForExit(5000) Then p.Kill()
        End Using
    End Sub

    Public Sub ClickAt(ByVal control As Control, ByVal point As Drawing.Point, Optional ByVal clicks As Integer = 1)
        ' xdotool works in screen coordinates, so the client-relative point is converted first;
        ' --sync waits for the pointer to arrive.
        Dim screen = control.PointToScreen(point)
        XDo(String.Format("mousemove --sync {0} {1} click --repeat {2} --delay 80 1", screen.X, screen.Y, clicks))
        ' Pumps messages so the click is handled before the caller checks results.
        Pump()
    End Sub

    Public Sub ClickOn(ByVal control As Control)
        ' Integer division gives the centre, e.g. a 75x20 control is clicked at (37,10).
        ClickAt(control, New Drawing.Point(control.Width \ 2, control.Height \ 2))
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal tag As String = Nothing) As T
        For Each c As Control In parent.Controls
            ' Searches depth-first, testing each control before its children, so the first match
            ' in Controls order wins; Nothing means no match.
            If TypeOf c Is T AndAlso (tag Is Nothing OrElse Equals(c.Tag, tag)) Then Return CType(c, T)
            Dim found = Find(Of T)(c, tag)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Module
