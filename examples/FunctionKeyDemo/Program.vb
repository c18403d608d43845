' Example: a form with the function-key bar that prints each key event it receives.
' F5 opens the login-group dialog with a few groups and prints the group chosen.
Imports Jalnorex.EpapCloud.EpapWebapi.Model
Imports Jalnorex.Pap05.Framework.UI

''' <summary>
''' Demo form whose function key bar raises one event per key. Each handler prints the event name to
''' the console.
''' </summary>
Public Class DemoForm
    Inherits FormBase

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to the bar's key events.
    ''' </summary>
    Private WithEvents Bar As New JalnorexFunctionControl()

    Public Sub New()
        Me.Text = "ファンクションキー"
        Me.ClientSize = New Drawing.Size(720, 200)
        Me.Controls.Add(Bar)
        Bar.F2KeyText = "登録"
        Bar.F5KeyText = "データ選択"
        Bar.F12KeyText = "終了"
        Bar.SF2KeyText = "一括登録"
        ' Captions are set here only for F2, F5, F12 and Shift+F2, and Shift+F5 is disabled.
        Bar.SF5Enabled = False
    End Sub

    Private Sub Print(ByVal text As String)
        Console.WriteLine(text)
    End Sub

    Private Sub Bar_F2KeyDown() Handles Bar.F2KeyDown
        Print("F2KeyDown")
    End Sub

    Private Sub Bar_SF2KeyDown() Handles Bar.SF2KeyDown
        Print("SF2KeyDown")
    End Sub

    Private Sub Bar_F10KeyDown() Handles Bar.F10KeyDown
        ' F10 gets no caption in the constructor but still prints when its event is raised.
        Print("F10KeyDown")
    End Sub

    Private Sub Bar_F12KeyDown() Handles Bar.F12KeyDown
        Print("F12KeyDown")
        ' F12 closes the form, which ends Application.Run in Main.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Raised when the form's help is requested, for example through HelpController.ShowFormHelp,
    ''' which calls RaiseHelpRequested.
    ''' </summary>
    Private Sub DemoForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        Print("help requested")
    End Sub

    Private Sub Bar_F5KeyDown() Handles Bar.F5KeyDown
        Print("F5KeyDown")
        Using dialog As New frmFwkLoginGroupSelect()
            ' The groups are listed out of ID order, and DefaultGroupID G002 names one of them.
            dialog.LoginGroupList = New List(Of GroupModel) From {
                New GroupModel With {.GroupID = "G003", .GroupName = "大阪支店"},
                New GroupModel With {.GroupID = "G001", .GroupName = "本社"},
                New GroupModel With {.GroupID = "G002", .GroupName = "東京支店"}}
            dialog.DefaultGroupID = "G002"
            ' A selection is printed only on OK. Passing Me as owner makes the dialog modal to
            ' this form, so other FormBase forms would see HasModal as True.
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Print("group chosen: " & dialog.SelectedLoginGroup.GroupID & " " & dialog.SelectedLoginGroup.GroupName)
            End If
        End Using
    End Sub

End Class

Public Module Program

    Public Sub Main()
        Application.EnableVisualStyles()
        ' Runs the message loop until DemoForm closes.
        Application.Run(New DemoForm())
    End Sub

End Module
