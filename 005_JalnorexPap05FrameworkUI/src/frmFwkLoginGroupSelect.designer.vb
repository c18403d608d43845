<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFwkLoginGroupSelect
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim SheetToolTipDataCollection1 As Jalnorex.Pap05.Framework.Data.SheetToolTipDataCollection = New Jalnorex.Pap05.Framework.Data.SheetToolTipDataCollection()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFwkLoginGroupSelect))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.shtLoginGroup = New Jalnorex.Pap05.Framework.UI.JalnorexSheetEx()
        Me.JalnorexLabel1 = New Jalnorex.Pap05.Framework.UI.JalnorexLabel()
        Me.btnOK = New Jalnorex.Pap05.Framework.UI.JalnorexButton()
        CType(Me.shtLoginGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'shtLoginGroup
        '
        Me.shtLoginGroup.CustomToolTipInfo = SheetToolTipDataCollection1
        Me.shtLoginGroup.Data = CType(resources.GetObject("shtLoginGroup.Data"), GrapeCity.Win.ElTabelle.SheetData)
        Me.shtLoginGroup.FocusBackColor = System.Drawing.SystemColors.Window
        Me.shtLoginGroup.HoldBackColor = System.Drawing.Color.Empty
        Me.shtLoginGroup.HoldForeColor = System.Drawing.Color.Empty
        Me.shtLoginGroup.Location = New System.Drawing.Point(27, 44)
        Me.shtLoginGroup.Name = "shtLoginGroup"
        Me.shtLoginGroup.Size = New System.Drawing.Size(586, 222)
        Me.shtLoginGroup.TabIndex = 1
        Me.shtLoginGroup.ToolTipDisplayPositionLowerRate = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'JalnorexLabel1
        '
        Appearance1.TextVAlignAsString = "Middle"
        Me.JalnorexLabel1.Appearance = Appearance1
        Me.JalnorexLabel1.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.JalnorexLabel1.Location = New System.Drawing.Point(27, 13)
        Me.JalnorexLabel1.Name = "JalnorexLabel1"
        Me.JalnorexLabel1.Size = New System.Drawing.Size(355, 25)
        Me.JalnorexLabel1.TabIndex = 0
        Me.JalnorexLabel1.Text = "ログインするe-PAPデータを選択してください。"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColorInternal = System.Drawing.SystemColors.ControlLight
        Me.btnOK.ExecuteEnterClick = False
        Me.btnOK.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOK.Location = New System.Drawing.Point(501, 273)
        Me.btnOK.MoveShiftEnter = True
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(112, 31)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "ＯＫ"
        Me.btnOK.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'frmFwkLoginGroupSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(644, 316)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.JalnorexLabel1)
        Me.Controls.Add(Me.shtLoginGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFwkLoginGroupSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "e-PAPデータ選択画面"
        CType(Me.shtLoginGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents shtLoginGroup As JalnorexSheetEx
    Friend WithEvents JalnorexLabel1 As JalnorexLabel
    Friend WithEvents btnOK As JalnorexButton
End Class
