' A function-key button that shows one of two caption and image pairs, chosen by a shift state,
' and paints them itself. Setting any of the four content properties, resizing, or calling
' ChangeShiftKey only stores the value and invalidates. The Paint handler then picks the active
' pair, enables the button only when its caption is non-empty, draws the image left-aligned and
' vertically centred, and centres the caption in the space that remains.
Imports System.ComponentModel

Imports Jalnorex.Pap05.Framework.Library.Attribute

<ClassVersionAttribute("10.0.0")> _
Public Class JalnorexFunctionButton
	Inherits JalnorexButton

	''' <summary>
	''' Pixel gap used around the image and the text area.
	''' </summary>
	Const ConstImageMargin As Integer = 1

#Region "Private Member"
	Private m_ButtonText As String
	''' <summary>メンバ変数 : ボタン文字列</summary>
	Private m_FuncButtonText As String
	''' <summary>メンバ変数 : ボタン文字列</summary>
	Private m_ShiftButtonText As String
	Private m_BtnBackImage As Image = Nothing
	Private m_FunctionImage As Image
	Private m_ShiftImage As Image
	Private m_OnShift As Boolean = False
	Private m_MyToolTip As ToolTip
#End Region

	''' <summary>ボタン画像プロパティ</summary>
	''' <remarks>使用可能なプロパティとします</remarks>
	<Description("ファンクションキーに表示する画像"), _
	  Category("Jalnorex")> _
	  Public Overloads Property FunctionImage() As Image
		Get
			Return Me.m_FunctionImage
		End Get
		Set(ByVal Value As Image)
			Me.m_FunctionImage = Value
			Invalidate()
		End Set
	End Property

	''' <summary>シフトキー押下時のボタン画像プロパティ</summary>
	<Description("シフトキー押下時にファンクションキーに表示する画像"), _
	  Category("Jalnorex")> _
	  Public Property ShiftImage() As Image
		Get
			Return Me.m_ShiftImage
		End Get
		Set(ByVal Value As Image)
			Me.m_ShiftImage = Value
			Invalidate()
		End Set
	End Property

	''' <summary>ボタン文字列プロパティ</summary>
	''' <remarks>使用可能なプロパティとします</remarks>
	<Description("ファンクションキーに表示する文字列"), _
	Category("Jalnorex"), _
	DefaultValueAttribute("")> _
	Public Overloads Property FunctionButtonText() As String
		Get
			Return Me.m_FuncButtonText
		End Get
		Set(ByVal Value As String)
			Me.m_FuncButtonText = Value
			Invalidate()
		End Set
	End Property

	''' <summary>シフトキー押下時のボタン文字列プロパティ</summary>
	<Description("シフトキー押下時にファンクションキーに表示する文字列"), _
	 Category("Jalnorex"), _
	 DefaultValueAttribute("")> _
	 Public Property ShiftButtonText() As String
		Get
			Return Me.m_ShiftButtonText
		End Get
		Set(ByVal Value As String)
			Me.m_ShiftButtonText = Value
			Invalidate()
		End Set
	End Property

	''' <summary>コントロールペイントイベントハンドラ</summary>
	Private Sub JalnorexFunctionButton_Paint(ByVal sender As Object, _
		ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		Dim btn_obj As JalnorexFunctionButton = CType(sender, JalnorexFunctionButton)

		If Me.m_OnShift Then
			Me.m_ButtonText = Me.m_ShiftButtonText
			Me.m_BtnBackImage = Me.m_ShiftImage
		Else
			Me.m_ButtonText = Me.m_FuncButtonText
			Me.m_BtnBackImage = Me.m_FunctionImage
		End If

		' In shift mode with no shift image set, this falls back to the normal function image.
		If (Me.m_BtnBackImage Is Nothing) Then
			Me.m_BtnBackImage = btn_obj.FunctionImage
		End If

		' In VB, Nothing compares equal to "", so a caption that was never set also disables the
		' button.
		If Me.m_ButtonText = "" Then
			MyBase.Enabled = False
		Else
			MyBase.Enabled = True
		End If

		If Not Me.m_BtnBackImage Is Nothing Then
			' The image sits two margins in from the left and is vertically centred with integer
			' division: a display height of 30 and an image height of 16 give a top of (30-16)\2 =
			' 7.
			Dim top_left As Point = New Point(btn_obj.DisplayRectangle.Left + JalnorexFunctionButton.ConstImageMargin * 2, btn_obj.DisplayRectangle.Top + ((btn_obj.DisplayRectangle.Height - Me.m_BtnBackImage.Height) \ 2))
			e.Graphics.DrawImage(Me.m_BtnBackImage, top_left)
		End If

		Dim sf As New StringFormat
		sf.Alignment = StringAlignment.Center
		sf.LineAlignment = StringAlignment.Center

		Dim brush As Brush
		' Reads the Enabled value just set from the caption, so a button with no caption draws in
		' gray.
		If MyBase.Enabled Then
			brush = New SolidBrush(btn_obj.ForeColor)
		Else
			brush = New SolidBrush(SystemColors.GrayText)
		End If

		Dim string_rectangle As RectangleF
		If Not Me.m_BtnBackImage Is Nothing Then
			' The text box starts just past the image. With a 16 px image on an 80x30 button, it
			' is x=17, y=1, width 80-18=62 and height 28.
			string_rectangle = New RectangleF( _
					Me.m_BtnBackImage.Width + JalnorexFunctionButton.ConstImageMargin, 1, _
					btn_obj.Width - (Me.m_BtnBackImage.Width + JalnorexFunctionButton.ConstImageMargin * 2), _
					btn_obj.Height - JalnorexFunctionButton.ConstImageMargin * 2)

		Else
			string_rectangle = New RectangleF( _
					JalnorexFunctionButton.ConstImageMargin, JalnorexFunctionButton.ConstImageMargin, _
					btn_obj.Width - (JalnorexFunctionButton.ConstImageMargin * 2), _
					btn_obj.Height - (JalnorexFunctionButton.ConstImageMargin * 2))

		End If

		e.Graphics.DrawString(m_ButtonText, btn_obj.Font, brush, string_rectangle, sf)
		' The brush and format are created on every paint and released here.
		brush.Dispose()
		sf.Dispose()
	End Sub

	''' <summary>コントロールリサイズイベントハンドラ</summary>
	Private Sub JalnorexFunctionButton_Resize( _
		ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles MyBase.Resize

		Invalidate()
	End Sub

	''' <summary>シフトキー押下時状態を設定します</summary>
	Public Sub ChangeShiftKey(ByVal ShiftKeyStatus As Boolean)
		' Only stores the state; the next paint swaps in the shift caption and image.
		Me.m_OnShift = ShiftKeyStatus
		Me.Invalidate()
	End Sub

	Public Sub SetMyToolTip(ByVal TipText As String)

		' The ToolTip is created once, so later calls replace the text on the same instance. The
		' delays are in milliseconds.
		If (Me.m_MyToolTip Is Nothing) Then
			Me.m_MyToolTip = New ToolTip()
			Me.m_MyToolTip.AutoPopDelay = 5000
			Me.m_MyToolTip.InitialDelay = 100
		End If
		Me.m_MyToolTip.SetToolTip(Me, TipText)

	End Sub

End Class
