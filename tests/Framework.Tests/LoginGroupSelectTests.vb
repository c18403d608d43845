' Tests for the login group selection dialog. Each test sets the dialog's group list and default
' ID, shows it modally through ShowDialog, and runs its checks inside the Shown handler while the
' dialog is on screen. After the dialog returns, the test checks the result and the selected
' group. The empty-list test runs a timer that closes the error box blocking the OK click,
' collecting that box's strings first.
Imports Jalnorex.EpapCloud.EpapWebapi.Model
Imports Jalnorex.Pap05.Framework.UI

Public Class LoginGroupSelectTests

    ''' <summary>
    ''' For example, Groups(3) yields G03, G02, G01, so tests can check that the dialog sorts them.
    ''' IDs are zero-padded to two digits so string order matches numeric order.
    ''' </summary>
    Private Shared Function Groups(ByVal count As Integer) As List(Of GroupModel)
        ' Given in reverse order of ID.
        Return Enumerable.Range(1, count).Reverse().Select(Function(i) New GroupModel With {.GroupID = "G" & i.ToString("00"), .GroupName = "グループ" & i}).ToList()
    End Function

    ''' <summary>Shows the dialog modally and runs the action once it is on screen.</summary>
    Private Shared Function ShowDialog(ByVal dialog As frmFwkLoginGroupSelect, ByVal action As Action(Of JalnorexSheetEx)) As DialogResult
        AddHandler dialog.Shown, Sub()
                                     Pump()
                                     action(Find(Of JalnorexSheetEx)(dialog))
                                     ' Closes the dialog when the action left it open, so
                                     ' ShowDialog still returns.
                                     If dialog.Visible Then dialog.Close()
                                 End Sub
        Return dialog.ShowDialog()
    End Function

    <Fact>
    Public Sub Dialog_ShowsGroupsSortedByID_ActivatesTheDefault_AndOKReturnsIt()
        Using dialog As New frmFwkLoginGroupSelect With {.LoginGroupList = Groups(12), .DefaultGroupID = "G11"}
            Dim rows As New List(Of String)
            Dim result = ShowDialog(dialog, Sub(sheet)
                                                For r = 0 To sheet.MaxRows - 1
                                                    rows.Add(sheet(0, r) & " " & sheet(1, r))
                                                Next
                                                ' With twelve groups sorted ascending, the default
                                                ' G11 sits at row index 10.
                                                Assert.Equal(10, sheet.ActivePosition.Row)
                                                Assert.Equal(sheet.Rows(0).Height, sheet.Rows(11).Height)
                                                Find(Of JalnorexButton)(dialog).PerformClick()
                                            End Sub)
            Assert.Equal(Enumerable.Range(1, 12).Select(Function(i) "G" & i.ToString("00") & " グループ" & i), rows)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal("G11", dialog.SelectedLoginGroup.GroupID)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOnARow_SelectsItsGroup()
        Using dialog As New frmFwkLoginGroupSelect With {.LoginGroupList = Groups(3), .DefaultGroupID = "G01"}
            Dim result = ShowDialog(dialog, Sub(sheet)
                                                Dim grid = sheet.Controls(0)
                                                ' Column 1, row 2 is the name cell of the third
                                                ' sorted row, which is G03.
                                                Dim cell = CType(grid, DataGridView).GetCellDisplayRectangle(1, 2, False)
                                                ' The point is 5 pixels in from the cell's left edge
                                                ' and at its vertical middle.
                                                ClickAt(grid, New Drawing.Point(cell.X + 5, cell.Y + cell.Height \ 2), 2)
                                            End Sub)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal("G03", dialog.SelectedLoginGroup.GroupID)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyList_OKShowsTheErrorAndTheDialogStaysOpen()
        Using dialog As New frmFwkLoginGroupSelect With {.LoginGroupList = New List(Of GroupModel), .DefaultGroupID = "G01"}
            Dim shown As New List(Of String)
            Dim stillOpen As Boolean
            ' Tick runs on the UI thread, so it fires while the error box's modal loop is pumping.
            Dim closer As New Timer() With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot dialog).ToList()
                                            ' Mono's message box draws its text itself: read it from the form's fields.
                                            shown.AddRange(f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                                                           .Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))))
                                            f.Close()
                                        Next
                                    End Sub
            ShowDialog(dialog, Sub(sheet)
                                   ' PerformClick does not return while the error box is open; the
                                   ' timer closes it, and the click then finishes.
                                   closer.Start()
                                   Find(Of JalnorexButton)(dialog).PerformClick()
                                   closer.Stop()
                                   ' Read here, before the Shown handler closes the dialog,
                                   ' because the dialog is still showing at this point.
                                   stillOpen = dialog.Visible AndAlso dialog.DialogResult = DialogResult.None
                               End Sub)
            Assert.True(stillOpen)
            Assert.Null(dialog.SelectedLoginGroup)
            ' Only the start of the message is checked.
            Assert.Contains(shown, Function(t) t IsNot Nothing AndAlso t.StartsWith("ボタンの押下時にエラーが発生しました。"))
        End Using
    End Sub

End Class
