' Shows the groups in LoginGroupList in a sheet, sorted by GroupID, with the row matching
' DefaultGroupID made active. Pressing OK or double-clicking a cell copies the group at the active
' row into SelectedLoginGroup and closes the dialog with an OK result. The caller must fill
' LoginGroupList, and may set DefaultGroupID, before the form loads. Row i of the sheet holds item
' i of the sorted list, and selection depends on that.
#Region " import "
Imports Jalnorex.Pap05.Framework.Library.Attribute
Imports GrapeCity.Win.ElTabelle
Imports GrapeCity.Win.ElTabelle.InputMan
Imports GrapeCity.Win.ElTabelle.Renderer
Imports Infragistics.Win.UltraWinTree
Imports Jalnorex.EpapCloud.EpapWebapi.Model
#End Region

''' <summary>
'''   e-PAPのバージョン選択画面クラス
''' </summary>
''' <remarks></remarks>
''' <history>
''' 2022/09/01 レビュー指摘事項対応
''' </history>
<ClassVersionAttribute("11.0.3")> _
Partial Public Class frmFwkLoginGroupSelect

#Region " Constant "

    ''' <summary>一覧の行数</summary>
    Private Const DEFAULTROWCOUNT As Integer = 10

#End Region


#Region " Field "


#End Region

#Region " Property "

    ''' <summary>
    ''' ログイン可能なe-PAPデータの一覧
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LoginGroupList() As List(Of GroupModel)

    ''' <summary>
    ''' デフォルトのe-PAPデータID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefaultGroupID() As String

    ''' <summary>
    ''' 選択されたe-PAPデータ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedLoginGroup() As GroupModel

#End Region

#Region " Init "
#End Region

#Region " Event "

    ''' <summary>
    ''' フォームロード時のイベント処理
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生したイベント</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2022/09/01 レビュー指摘事項対応
    ''' </history>
    Private Sub frmFwkLoginGroupSelect_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' If loading fails, a message is shown and the form stays open without being closed.
        Try
            ' 全画面のシートでEnter＝Tab
            With Me.shtLoginGroup.Controller
                ' Enter moves focus like Tab, and Tab steps from cell to cell within the sheet.
                .IsFocusMoveOnEnter = True
                .IsCellMoveOnTab = True
                .IsMoveOnTab = True
            End With
            ' データの設定
            SetData()
            ' フォーマット設定後に、選択状態を初期化する。
            Me.btnOK.Select()

        Catch ex As Exception
            UIUtil.ShowErrorMessage("画面の起動時にエラーが発生しました。", ex, MessageBoxButtons.OK, MessageBoxIcon.Hand, False)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' ＯＫボタンクリックイベント処理
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生したイベント</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2022/09/01 レビュー指摘事項対応
    ''' </history>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' The button and the double-click handler share SelectLoginGroup, so both pick the row the
        ' same way.
        Try
            SelectLoginGroup()
        Catch ex As Exception
            UIUtil.ShowErrorMessage("ボタンの押下時にエラーが発生しました。", ex, MessageBoxButtons.OK, MessageBoxIcon.Hand, False)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' リストダブルクリック時のイベント処理
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">発生したイベント</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2024/04/30 12004 エラー内容を分かりやすくする対応
    ''' </history>
    Private Sub shtLoginGroup_CellDoubleClick(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.ClickEventArgs) Handles shtLoginGroup.CellDoubleClick
        Try
            SelectLoginGroup()
        Catch ex As Exception
            UIUtil.ShowErrorMessage("セルをダブルクリックした時の処理で、エラー発生しました。", ex, MessageBoxButtons.OK, MessageBoxIcon.Hand, False)
            Return
        End Try
    End Sub

#End Region

#Region " Method "

    ''' <summary>
    ''' データの設定を行う
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2022/09/01 レビュー指摘事項対応
    ''' </history>
    Private Sub SetData()

        ' シートの設定
        Me.shtLoginGroup.Redraw = False
        Me.shtLoginGroup.KeyAction(KeyAction.EditReset)

        ' 行数の設定
        Me.shtLoginGroup.MaxRows = Me.LoginGroupList.Count

        ' The sheet is taken to have formatting on its first DEFAULTROWCOUNT rows; extra rows get
        ' the first row's format and height. For example, 13 groups gives MaxRows 13, so rows 10
        ' to 12 are copied. With 10 or fewer groups, MaxRows alone trims the sheet.
        Dim i As Integer
        If DEFAULTROWCOUNT < Me.LoginGroupList.Count Then
            ' 書式のコピー
            For i = DEFAULTROWCOUNT To Me.shtLoginGroup.MaxRows - 1
                ' 1行目をコピー
                Me.shtLoginGroup.Copy(New Range(0, 0, Me.shtLoginGroup.MaxColumns - 1, 0), New Position(0, i), DataTransferMode.Format)
                Me.shtLoginGroup.Rows(i).Height = Me.shtLoginGroup.Rows(0).Height
            Next
        End If
        ' 書式のクリア
        Me.shtLoginGroup.Controller.InitCell()

        ' ソート
        Me.LoginGroupList.Sort(Function(x, y) x.GroupID.CompareTo(y.GroupID))

        ' 格納
        For i = 0 To Me.LoginGroupList.Count - 1
            ' The list was sorted in place just above, so sheet row i and list index i refer to
            ' the same group. If the list is reordered without rewriting the sheet, the wrong
            ' group would be returned.
            Me.shtLoginGroup.SetDBValue(New Position(0, i), Me.LoginGroupList.Item(i).GroupID, False, False, "オーバーフローが発生しました。")
            Me.shtLoginGroup.SetDBValue(New Position(1, i), Me.LoginGroupList.Item(i).GroupName, False, False, "オーバーフローが発生しました。")
            ' デフォルト行にカーソルを移動
            If Me.LoginGroupList.Item(i).GroupID = Me.DefaultGroupID Then
                ' If several groups match, the last one stays active; if none match, the active
                ' position is not changed here.
                Me.shtLoginGroup.ActivePosition = New Position(0, i)
            End If
        Next

        ' シートの設定
        Me.shtLoginGroup.Redraw = True

    End Sub

    ''' <summary>
    ''' ログイングループの選択
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2022/09/01 レビュー指摘事項対応
    ''' </history>
    Private Sub SelectLoginGroup()
        ' The active row is used directly as a list index; with an empty list the lookup throws,
        ' and the calling handler shows the error. Setting DialogResult closes a modally shown
        ' form.
        Me.SelectedLoginGroup = Me.LoginGroupList.Item(Me.shtLoginGroup.ActivePosition.Row)
        ' フォームを閉じる。
        Me.DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
