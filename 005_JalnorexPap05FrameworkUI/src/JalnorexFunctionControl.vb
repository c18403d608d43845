' Provides a bar of twelve function-key buttons docked at the bottom of its form, which turns
' F1–F12 presses, right Ctrl presses and button clicks into the F and SF events, with SF meaning
' the Shift variant. The property setters store captions, tooltips and enabled flags in fields and
' push them to the buttons, and the Load handler hooks the parent form and applies everything
' once. m_IsPuttingShiftKey is the shared state: the form's KeyDown, a polling timer and the
' form's Deactivate change it through SetFunctionKeyText, and SendFunctionKey reads it to choose
' between the F and SF event. Paint and Resize keep the height fixed and split the width evenly
' across the buttons.
Imports System.ComponentModel
Imports Jalnorex.Pap05.Framework.Library
Imports Jalnorex.Pap05.Framework.UI.ServiceGateway

Partial Public Class JalnorexFunctionControl
    '   'MSW0005-0321 コマンドキーのShift化 2010/9

    Private Const GROUPBOX_MARGIN As Integer = 8
    Private Const BUTTOMTEXT_SHIFT As String = "SHIFT+"
    ''' <summary>
    ''' Height forced on both the control and GroupBox1 by SetControlPosition, which runs on every
    ''' paint, so any other height set in the designer or by a caller is overwritten at the next
    ''' repaint.
    ''' </summary>
    Private Const CONTROL_HEIGHT As Integer = 38

    ''' <summary>
    ''' Pixel gaps left of the first button and right of the last; JalnorexFunctionControl_Resize
    ''' subtracts both before dividing the rest into twelve equal widths.
    ''' </summary>
    Private Const LeftMargin As Integer = 4
    Private Const RightMargin As Integer = 2

#Region "Eventの定義"
    ''' <summary>
    ''' F1キーダウン時発生
    ''' </summary>
    Public Event F1KeyDown()
    ''' <summary>
    ''' F2キーダウン時発生
    ''' </summary>
    Public Event F2KeyDown()
    ''' <summary>
    ''' F3キーダウン時発生
    ''' </summary>
    Public Event F3KeyDown()
    ''' <summary>
    ''' F4キーダウン時発生
    ''' </summary>
    Public Event F4KeyDown()
    ''' <summary>
    ''' F5キーダウン時発生
    ''' </summary>
    Public Event F5KeyDown()
    ''' <summary>
    ''' F6キーダウン時発生
    ''' </summary>
    Public Event F6KeyDown()
    ''' <summary>
    ''' F7キーダウン時発生
    ''' </summary>
    Public Event F7KeyDown()
    ''' <summary>
    ''' F8キーダウン時発生
    ''' </summary>
    Public Event F8KeyDown()
    ''' <summary>
    ''' F9キーダウン時発生
    ''' </summary>
    Public Event F9KeyDown()
    ''' <summary>
    ''' F10キーダウン時発生
    ''' </summary>
    Public Event F10KeyDown()
    ''' <summary>
    ''' F11キーダウン時発生
    ''' </summary>
    Public Event F11KeyDown()
    ''' <summary>
    ''' F12キーダウン時発生
    ''' </summary>
    Public Event F12KeyDown()

    ''' <summary>
    ''' +F1キーダウン時発生
    ''' </summary>
    Public Event SF1KeyDown()
    ''' <summary>
    ''' +F2キーダウン時発生
    ''' </summary>
    Public Event SF2KeyDown()
    ''' <summary>
    ''' +F3キーダウン時発生
    ''' </summary>
    Public Event SF3KeyDown()
    ''' <summary>
    ''' +F4キーダウン時発生
    ''' </summary>
    Public Event SF4KeyDown()
    ''' <summary>
    ''' +F5キーダウン時発生
    ''' </summary>
    Public Event SF5KeyDown()
    ''' <summary>
    ''' +F6キーダウン時発生
    ''' </summary>
    Public Event SF6KeyDown()
    ''' <summary>
    ''' +F7キーダウン時発生
    ''' </summary>
    Public Event SF7KeyDown()
    ''' <summary>
    ''' +F8キーダウン時発生
    ''' </summary>
    Public Event SF8KeyDown()
    ''' <summary>
    ''' +F9キーダウン時発生
    ''' </summary>
    Public Event SF9KeyDown()
    ''' <summary>
    ''' +F10キーダウン時発生
    ''' </summary>
    Public Event SF10KeyDown()
    ''' <summary>
    ''' +F11キーダウン時発生
    ''' </summary>
    Public Event SF11KeyDown()
    ''' <summary>
    ''' +F12キーダウン時発生
    ''' </summary>
    Public Event SF12KeyDown()
#End Region

    ''' <summary>
    ''' Parent form captured in Load and declared WithEvents so the KeyDown and Deactivate handlers
    ''' attach to it. Load also turns on its KeyPreview, so its KeyDown sees function keys even
    ''' while a child control has focus.
    ''' </summary>
    WithEvents m_MyParentForm As FormBase
    ''' <summary>
    ''' Immediate parent, captured in Load. Its Resize repaints this control, and its
    ''' DisplayRectangle supplies the left edge and width used by SetControlPosition when the
    ''' control is not docked to the top, bottom or fill.
    ''' </summary>
    WithEvents m_MyparentControl As Control
    Private m_ControlPosFromLeftUnder As Point
    ''' <summary>
    ''' True while the bar shows the Shift captions and the SF enabled flags. Only
    ''' SetFunctionKeyText writes it, and SendFunctionKey reads it to pick the SF event over the F
    ''' event, so the captions on screen and the event raised follow the same flag.
    ''' </summary>
    Private m_IsPuttingShiftKey As Boolean = False
    ''' <summary>
    ''' Lower bound on the width in SetControlPosition; it is zero until Load sets it to 640.
    ''' </summary>
    Private m_MinWidth As Integer

#Region "内部変数"
    ''' <summary>
    ''' Enabled flags for the unshifted layer. SetFunctionKeyEnabled copies them to the buttons
    ''' while m_IsPuttingShiftKey is False, and SendFunctionKey checks them again before raising an
    ''' event, so a disabled key does nothing whether it comes from a click or the keyboard. F4
    ''' starts False to match its DefaultValue(False) attribute.
    ''' </summary>
    Private m_F1Enabled As Boolean = True
    Private m_F2Enabled As Boolean = True
    Private m_F3Enabled As Boolean = True
    Private m_F4Enabled As Boolean = False
    Private m_F5Enabled As Boolean = True
    Private m_F6Enabled As Boolean = True
    Private m_F7Enabled As Boolean = True
    Private m_F8Enabled As Boolean = True
    Private m_F9Enabled As Boolean = True
    Private m_F10Enabled As Boolean = True
    Private m_F11Enabled As Boolean = True
    Private m_F12Enabled As Boolean = True

    ''' <summary>
    ''' Same flags for the Shift layer, read in place of the F flags while m_IsPuttingShiftKey is
    ''' True; SF4 also starts False. Keep each initial value equal to its property's DefaultValue,
    ''' because the designer writes out no value that equals the attribute's default, and the form
    ''' then gets the field initializer.
    ''' </summary>
    Private m_SF1Enabled As Boolean = True
    Private m_SF2Enabled As Boolean = True
    Private m_SF3Enabled As Boolean = True
    Private m_SF4Enabled As Boolean = False
    Private m_SF5Enabled As Boolean = True
    Private m_SF6Enabled As Boolean = True
    Private m_SF7Enabled As Boolean = True
    Private m_SF8Enabled As Boolean = True
    Private m_SF9Enabled As Boolean = True
    Private m_SF10Enabled As Boolean = True
    Private m_SF11Enabled As Boolean = True
    Private m_SF12Enabled As Boolean = True

    ''' <summary>
    ''' Captions pushed to each button's FunctionButtonText by SetFunctionKeyText. F1 starts with
    ''' the same text given in F1KeyText's DefaultValue; the rest start empty.
    ''' </summary>
    Private m_F1KeyText As String = "ヘルプ"
    Private m_F2KeyText As String = ""
    Private m_F3KeyText As String = ""
    Private m_F4KeyText As String = ""
    Private m_F5KeyText As String = ""
    Private m_F6KeyText As String = ""
    Private m_F7KeyText As String = ""
    Private m_F8KeyText As String = ""
    Private m_F9KeyText As String = ""
    Private m_F10KeyText As String = ""
    Private m_F11KeyText As String = ""
    Private m_F12KeyText As String = ""
    ''' <summary>
    ''' Captions for the Shift layer, pushed to ShiftButtonText. Both sets live on every button at
    ''' once, and ChangeShiftKey chooses which one a button shows.
    ''' </summary>
    Private m_SF1KeyText As String = ""
    Private m_SF2KeyText As String = ""
    Private m_SF3KeyText As String = ""
    Private m_SF4KeyText As String = ""
    Private m_SF5KeyText As String = ""
    Private m_SF6KeyText As String = ""
    Private m_SF7KeyText As String = ""
    Private m_SF8KeyText As String = ""
    Private m_SF9KeyText As String = ""
    Private m_SF10KeyText As String = ""
    Private m_SF11KeyText As String = ""
    Private m_SF12KeyText As String = ""

    ''' <summary>
    ''' Tooltip texts kept for the getters. Each setter also hands its value straight to the
    ''' matching button, and there is no Shift set of tooltips.
    ''' </summary>
    Private m_F1ToolTipText As String = ""
    Private m_F2ToolTipText As String = ""
    Private m_F3ToolTipText As String = ""
    Private m_F4ToolTipText As String = ""
    Private m_F5ToolTipText As String = ""
    Private m_F6ToolTipText As String = ""
    Private m_F7ToolTipText As String = ""
    Private m_F8ToolTipText As String = ""
    Private m_F9ToolTipText As String = ""
    Private m_F10ToolTipText As String = ""
    Private m_F11ToolTipText As String = ""
    Private m_F12ToolTipText As String = ""

#End Region

    ''' <summary>
    ''' Docks to the bottom before Load runs, which makes SetControlPosition stop right after fixing
    ''' the height. TabStop and the Selectable style are turned off so the bar itself is not a stop
    ''' when the user tabs through the form and cannot be selected.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Me.Dock = DockStyle.Bottom
        Me.TabStop = False
        Me.SetStyle(ControlStyles.Selectable, False)
    End Sub

#Region "プロパティ"
    ''' <summary>
    ''' Each caption setter stores the value and then pushes all 24 captions again with the current
    ''' Shift state, so a caption changed while its layer is shown appears at once. The setter can
    ''' run before Load because SetFunctionKeyText touches only the buttons created by
    ''' InitializeComponent, not the parent.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("F1キーボタンに表示する文字列"), _
    DefaultValue("ヘルプ")> _
    Public Property F1KeyText() As String
        Get
            Return m_F1KeyText
        End Get
        Set(ByVal value As String)
            ' The field is assigned before the push because SetFunctionKeyText reads every caption
            ' from the fields, not from this value.
            m_F1KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F2キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F2KeyText() As String
        Get
            Return m_F2KeyText
        End Get
        Set(ByVal value As String)
            m_F2KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F3キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F3KeyText() As String
        Get
            Return m_F3KeyText
        End Get
        Set(ByVal value As String)
            m_F3KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F4キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F4KeyText() As String
        Get
            Return btnFunctionKey4.FunctionButtonText
        End Get
        Set(ByVal value As String)
            m_F4KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F5キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F5KeyText() As String
        Get
            Return m_F5KeyText
        End Get
        Set(ByVal value As String)
            m_F5KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F6キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F6KeyText() As String
        Get
            Return m_F6KeyText
        End Get
        Set(ByVal value As String)
            m_F6KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F7キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F7KeyText() As String
        Get
            Return m_F7KeyText
        End Get
        Set(ByVal value As String)
            m_F7KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("F8キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property F8KeyText() As String
        Get
            Return m_F8KeyText
        End Get
        Set(ByVal value As String)
            m_F8KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
 Description("F9キーボタンに表示する文字列"), _
 DefaultValue("")> _
    Public Property F9KeyText() As String
        Get
            Return m_F9KeyText
        End Get
        Set(ByVal value As String)
            m_F9KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
 Description("F10キーボタンに表示する文字列"), _
 DefaultValue("")> _
    Public Property F10KeyText() As String
        Get
            Return m_F10KeyText
        End Get
        Set(ByVal value As String)
            m_F10KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
 Description("F11キーボタンに表示する文字列"), _
 DefaultValue("")> _
    Public Property F11KeyText() As String
        Get
            Return m_F11KeyText
        End Get
        Set(ByVal value As String)
            m_F11KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F12キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property F12KeyText() As String
        Get
            Return m_F12KeyText
        End Get
        Set(ByVal value As String)
            m_F12KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    ''' <summary>
    ''' Shift captions follow the same path: the value is stored and pushed to ShiftButtonText at
    ''' once, but the button shows it only while m_IsPuttingShiftKey is True.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("SHIFT+F1キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property SF1KeyText() As String
        Get
            Return m_SF1KeyText
        End Get
        Set(ByVal value As String)
            m_SF1KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property
    <Category("Jalnorex"), _
    Description("SHIFT+F2キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property SF2KeyText() As String
        Get
            Return m_SF2KeyText
        End Get
        Set(ByVal value As String)
            m_SF2KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F3キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF3KeyText() As String
        Get
            Return m_SF3KeyText
        End Get
        Set(ByVal value As String)
            m_SF3KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SHIFT+F4キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property SF4KeyText() As String
        Get
            Return m_SF4KeyText
        End Get
        Set(ByVal value As String)
            m_SF4KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F5キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF5KeyText() As String
        Get
            Return m_SF5KeyText
        End Get
        Set(ByVal value As String)
            m_SF5KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F6キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF6KeyText() As String
        Get
            Return m_SF6KeyText
        End Get
        Set(ByVal value As String)
            m_SF6KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F7キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF7KeyText() As String
        Get
            Return m_SF7KeyText
        End Get
        Set(ByVal value As String)
            m_SF7KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F8キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF8KeyText() As String
        Get
            Return m_SF8KeyText
        End Get
        Set(ByVal value As String)
            m_SF8KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F9キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF9KeyText() As String
        Get
            Return m_SF9KeyText
        End Get
        Set(ByVal value As String)
            m_SF9KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SHIFT+F10キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property SF10KeyText() As String
        Get
            Return m_SF10KeyText
        End Get
        Set(ByVal value As String)
            m_SF10KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("SHIFT+F11キーボタンに表示する文字列"), _
   DefaultValue("")> _
    Public Property SF11KeyText() As String
        Get
            Return m_SF11KeyText
        End Get
        Set(ByVal value As String)
            m_SF11KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SHIFT+F12キーボタンに表示する文字列"), _
    DefaultValue("")> _
    Public Property SF12KeyText() As String
        Get
            Return m_SF12KeyText
        End Get
        Set(ByVal value As String)
            m_SF12KeyText = value
            SetFunctionKeyText(m_IsPuttingShiftKey)
        End Set
    End Property

    ''' <summary>
    ''' Tooltip setters update a single button through SetMyToolTip and neither redraw the bar nor
    ''' look at the Shift state, so the same tooltip stays whether the F or the SF caption is
    ''' showing.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("F1キーボタンのツールチップに表示する文字列を設定 または取得する"), _
    DefaultValue("")> _
    Public Property F1ToolTipText() As String
        Get
            Return m_F1ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F1ToolTipText = value
            Me.btnFunctionKey1.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F2キーボタンのツールチップに表示する文字列を設定 または取得する"), _
    DefaultValue("")> _
    Public Property F2ToolTipText() As String
        Get
            Return m_F2ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F2ToolTipText = value
            Me.btnFunctionKey2.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("F3キーボタンのツールチップに表示する文字列を設定 または取得する"), _
   DefaultValue("")> _
    Public Property F3ToolTipText() As String
        Get
            Return m_F3ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F3ToolTipText = value
            Me.btnFunctionKey3.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F4キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F4ToolTipText() As String
        Get
            Return m_F4ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F4ToolTipText = value
            Me.btnFunctionKey4.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F5キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F5ToolTipText() As String
        Get
            Return m_F5ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F5ToolTipText = value
            Me.btnFunctionKey5.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F6キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F6ToolTipText() As String
        Get
            Return m_F6ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F6ToolTipText = value
            Me.btnFunctionKey6.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("F7キーボタンのツールチップに表示する文字列を設定 または取得する"), _
   DefaultValue("")> _
    Public Property F7ToolTipText() As String
        Get
            Return m_F7ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F7ToolTipText = value
            Me.btnFunctionKey7.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("F8キーボタンのツールチップに表示する文字列を設定 または取得する"), _
   DefaultValue("")> _
    Public Property F8ToolTipText() As String
        Get
            Return m_F8ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F8ToolTipText = value
            Me.btnFunctionKey8.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
   Description("F9キーボタンのツールチップに表示する文字列を設定 または取得する"), _
   DefaultValue("")> _
    Public Property F9ToolTipText() As String
        Get
            Return m_F9ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F9ToolTipText = value
            Me.btnFunctionKey9.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F10キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F10ToolTipText() As String
        Get
            Return m_F10ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F10ToolTipText = value
            Me.btnFunctionKey10.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F11キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F11ToolTipText() As String
        Get
            Return m_F11ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F11ToolTipText = value
            Me.btnFunctionKey11.SetMyToolTip(value)
        End Set
    End Property

    <Category("Jalnorex"), _
  Description("F12キーボタンのツールチップに表示する文字列を設定 または取得する"), _
  DefaultValue("")> _
    Public Property F12ToolTipText() As String
        Get
            Return m_F12ToolTipText
        End Get
        Set(ByVal value As String)
            Me.m_F12ToolTipText = value
            Me.btnFunctionKey12.SetMyToolTip(value)
        End Set
    End Property

    ''' <summary>
    ''' Enabled setters store the flag and then reapply the whole layer that is currently shown.
    ''' Setting an F flag while the Shift layer is displayed therefore changes no button until the
    ''' display returns to the unshifted layer.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("F1キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F1Enabled() As Boolean
        Get
            Return m_F1Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F1Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
Description("F2キーボタンが有効であるかを設定 または取得する"), _
DefaultValue(True)> _
    Public Property F2Enabled() As Boolean
        Get
            Return m_F2Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F2Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F3キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F3Enabled() As Boolean
        Get
            Return m_F3Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F3Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, unlike the other unshifted keys; this attribute and the m_F4Enabled
    ''' initializer must stay equal.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("F4キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(False)> _
    Public Property F4Enabled() As Boolean
        Get
            Return m_F4Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F4Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F5キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F5Enabled() As Boolean
        Get
            Return m_F5Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F5Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F6キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F6Enabled() As Boolean
        Get
            Return m_F6Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F6Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F7キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F7Enabled() As Boolean
        Get
            Return m_F7Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F7Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F8キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F8Enabled() As Boolean
        Get
            Return m_F8Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F8Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F9キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F9Enabled() As Boolean
        Get
            Return m_F9Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F9Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F10キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F10Enabled() As Boolean
        Get
            Return m_F10Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F10Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F11キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F11Enabled() As Boolean
        Get
            Return m_F11Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F11Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("F12キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property F12Enabled() As Boolean
        Get
            Return m_F12Enabled
        End Get
        Set(ByVal value As Boolean)
            m_F12Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    ''' <summary>
    ''' Shift flags reach the buttons only while the Shift layer is shown. For example, setting
    ''' SF3Enabled to False while unshifted leaves btnFunctionKey3 enabled; it greys out only once
    ''' Shift switches the layer, and SendFunctionKey refuses SF3 from then on.
    ''' </summary>
    <Category("Jalnorex"), _
  Description("SF1キーボタンが有効であるかを設定 または取得する"), _
  DefaultValue(True)> _
    Public Property SF1Enabled() As Boolean
        Get
            Return m_SF1Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF1Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
Description("SF2キーボタンが有効であるかを設定 または取得する"), _
DefaultValue(True)> _
    Public Property SF2Enabled() As Boolean
        Get
            Return m_SF2Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF2Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF3キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF3Enabled() As Boolean
        Get
            Return m_SF3Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF3Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    ''' <summary>
    ''' Starts False like F4, so SF4KeyDown is not raised until a caller sets this to True.
    ''' </summary>
    <Category("Jalnorex"), _
    Description("SF4キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(False)> _
    Public Property SF4Enabled() As Boolean
        Get
            Return m_SF4Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF4Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF5キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF5Enabled() As Boolean
        Get
            Return m_SF5Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF5Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF6キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF6Enabled() As Boolean
        Get
            Return m_SF6Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF6Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF7キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF7Enabled() As Boolean
        Get
            Return m_SF7Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF7Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF8キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF8Enabled() As Boolean
        Get
            Return m_SF8Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF8Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF9キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF9Enabled() As Boolean
        Get
            Return m_SF9Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF9Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF10キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF10Enabled() As Boolean
        Get
            Return m_SF10Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF10Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF11キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF11Enabled() As Boolean
        Get
            Return m_SF11Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF11Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

    <Category("Jalnorex"), _
    Description("SF12キーボタンが有効であるかを設定 または取得する"), _
    DefaultValue(True)> _
    Public Property SF12Enabled() As Boolean
        Get
            Return m_SF12Enabled
        End Get
        Set(ByVal value As Boolean)
            m_SF12Enabled = value
            SetFunctionKeyEnabled(m_IsPuttingShiftKey)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Captures the parent and the parent form, which are only available once the control is placed
    ''' on a form. m_MinWidth has to be set before SetControlPosition, which compares against it.
    ''' The text and enabled pushes then apply whatever the designer set, on the unshifted layer
    ''' since m_IsPuttingShiftKey is still False.
    ''' </summary>
    Private Sub JalnorexFunctionControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        m_MyparentControl = Me.Parent
        m_MyParentForm = Me.ParentForm
        ' Without KeyPreview the form raises KeyDown only when it has focus itself, so function
        ' keys typed into a text box would never reach m_MyParentForm_KeyDown.
        m_MyParentForm.KeyPreview = True
        m_MinWidth = 640
        SetControlPosition()
        SetFunctionKeyText(m_IsPuttingShiftKey)
        SetFunctionKeyEnabled(m_IsPuttingShiftKey)
    End Sub


    ''' <summary>
    ''' Copies one of the two flag sets onto the twelve buttons, the F set when IsShiftKey is False
    ''' and the SF set otherwise, and then forces a redraw. It does not change m_IsPuttingShiftKey;
    ''' callers pass the same value they passed to SetFunctionKeyText so captions and enabled state
    ''' describe the same layer.
    ''' </summary>
    Private Sub SetFunctionKeyEnabled(Optional ByVal IsShiftKey As Boolean = False)
        If IsShiftKey = False Then
            Me.btnFunctionKey1.Enabled = m_F1Enabled
            Me.btnFunctionKey2.Enabled = m_F2Enabled
            Me.btnFunctionKey3.Enabled = m_F3Enabled
            Me.btnFunctionKey4.Enabled = m_F4Enabled
            Me.btnFunctionKey5.Enabled = m_F5Enabled
            Me.btnFunctionKey6.Enabled = m_F6Enabled
            Me.btnFunctionKey7.Enabled = m_F7Enabled
            Me.btnFunctionKey8.Enabled = m_F8Enabled
            Me.btnFunctionKey9.Enabled = m_F9Enabled
            Me.btnFunctionKey10.Enabled = m_F10Enabled
            Me.btnFunctionKey11.Enabled = m_F11Enabled
            Me.btnFunctionKey12.Enabled = m_F12Enabled
        Else
            Me.btnFunctionKey1.Enabled = m_SF1Enabled
            Me.btnFunctionKey2.Enabled = m_SF2Enabled
            Me.btnFunctionKey3.Enabled = m_SF3Enabled
            Me.btnFunctionKey4.Enabled = m_SF4Enabled
            Me.btnFunctionKey5.Enabled = m_SF5Enabled
            Me.btnFunctionKey6.Enabled = m_SF6Enabled
            Me.btnFunctionKey7.Enabled = m_SF7Enabled
            Me.btnFunctionKey8.Enabled = m_SF8Enabled
            Me.btnFunctionKey9.Enabled = m_SF9Enabled
            Me.btnFunctionKey10.Enabled = m_SF10Enabled
            Me.btnFunctionKey11.Enabled = m_SF11Enabled
            Me.btnFunctionKey12.Enabled = m_SF12Enabled
        End If

        BtnInvalidate()

    End Sub

    ''' <summary>
    ''' Queues a repaint of all twelve buttons. Both the caption push and the enabled push end here
    ''' so each button draws the layer just chosen.
    ''' </summary>
    Private Sub BtnInvalidate()
        'MSW0005-0321 コマンドキーのShift化 2010/8
        Me.btnFunctionKey1.Invalidate()
        Me.btnFunctionKey2.Invalidate()
        Me.btnFunctionKey3.Invalidate()
        Me.btnFunctionKey4.Invalidate()
        Me.btnFunctionKey5.Invalidate()
        Me.btnFunctionKey6.Invalidate()
        Me.btnFunctionKey7.Invalidate()
        Me.btnFunctionKey8.Invalidate()
        Me.btnFunctionKey9.Invalidate()
        Me.btnFunctionKey10.Invalidate()
        Me.btnFunctionKey11.Invalidate()
        Me.btnFunctionKey12.Invalidate()
    End Sub

    ''' <summary>
    ''' Only invalidates this control. The repaint then runs JalnorexFunctionControl_Paint, which
    ''' calls SetControlPosition, so a parent resize re-fits the width through the paint path rather
    ''' than directly.
    ''' </summary>
    Private Sub m_MyparentControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyparentControl.Resize
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Fixes the height at CONTROL_HEIGHT on every call. When the control is docked to the bottom,
    ''' top or fill, as the constructor arranges, docking owns position and width and the method
    ''' stops. Otherwise it aligns to the parent's client left edge and takes the parent's client
    ''' width but no less than m_MinWidth: a parent 800 wide gives 800, one 500 wide gives 640 and
    ''' the bar runs past the parent's right edge.
    ''' </summary>
    Private Sub SetControlPosition()
        '高さ固定
        Me.Height = CONTROL_HEIGHT
        ' GroupBox1 is kept at the same height as the control so its frame fills the bar.
        GroupBox1.Height = Me.Height

        ' Or evaluates all three comparisons; with no side effects the result is the same as
        ' OrElse.
        If Me.Dock = DockStyle.Bottom Or Me.Dock = DockStyle.Top _
         Or Me.Dock = DockStyle.Fill Then
            Exit Sub
        End If

        '左上隅に合わせる
        Me.Left = m_MyparentControl.DisplayRectangle.Left

        '幅はコントロールの幅により変更(MinWidthに合わす)
        If m_MyparentControl.DisplayRectangle.Width >= m_MinWidth Then
            ' Uses the client area reported by DisplayRectangle rather than the parent's outer
            ' Width.
            Me.Width = m_MyparentControl.DisplayRectangle.Width
            GroupBox1.Width = Me.Width
        Else
            Me.Width = m_MinWidth
            GroupBox1.Width = Me.Width
        End If

    End Sub

#Region "キーが押された時の処理"

    ''' <summary>
    ''' キーが押されたときイベント発生
    ''' </summary>
    Private Sub m_MyParentForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_MyParentForm.KeyDown
        '' 子画面が出ている場合は動作しない
        If m_MyParentForm.HasModal = True Then
            ' While the form reports a modal child, returning here skips both the Shift display
            ' update and every event, so function keys pressed in the child cannot act on this
            ' form.
            Exit Sub
        End If

        '   'MSW0005-0321 コマンドキーのShift化 2010/9
        If e.Shift <> m_IsPuttingShiftKey Then
            ' Pressing Shift on its own arrives here with KeyCode ShiftKey and e.Shift True, which
            ' switches the bar to the Shift layer before any function key is pressed. Releasing
            ' Shift raises no KeyDown, so the way back to the unshifted layer is Timer1_Elapsed or
            ' Deactivate.
            SetFunctionKeyText(e.Shift)
            ' The enabled flags follow the same layer, so a greyed button matches a key that
            ' SendFunctionKey would refuse.
            SetFunctionKeyEnabled(e.Shift)
        End If


        ' The layer switch above runs first so a press is routed by the Shift state of this same
        ' key event. For example, with the bar unshifted, Shift+F5 sets m_IsPuttingShiftKey to
        ' True and then SendFunctionKey(Keys.F5) raises SF5KeyDown if m_SF5Enabled is True.
        Select Case e.KeyCode
            ' F1 through F12 are consecutive values in the Keys enumeration, so this range matches
            ' exactly the twelve function keys.
            Case Keys.F1 To Keys.F12
                SendFunctionKey(e.KeyCode)
                ' Only F10 is marked handled, which keeps it from reaching the focused control.
                ' The other function keys still go on to the focused control after their event has
                ' been raised.
                If e.KeyCode = Keys.F10 Then
                    e.Handled = True
                End If
        End Select

        '右Ctrlキーで動作
        If e.KeyCode = Keys.ControlKey AndAlso e.Shift = False AndAlso e.Alt = False AndAlso (Me.GetKeyState(&HA3) And &H80) <> 0 AndAlso FwkEPapInputControlData.Instance.CanUseRightControlKeyReplace() Then
            ' Only the press of the right Ctrl key itself sends F10; another key pressed while
            ' right Ctrl is down, such as a copy shortcut, is left alone. Shift is false here, so
            ' this always takes the unshifted F10 path and is still subject to m_F10Enabled and
            ' CanUseRightControlKeyReplace.
            SendFunctionKey(Keys.F10)
            ' Marked handled so the focused control does not receive the Ctrl press as well.
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Win32 call returning the state Windows has recorded for the given virtual key. The callers
    ''' here treat a set &amp;H80 bit as the key being down, which lets them check a key apart from
    ''' the KeyEventArgs being handled.
    ''' </summary>
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' Writes both caption sets onto every button, normal captions into FunctionButtonText and
    ''' Shift captions into ShiftButtonText, then tells each button through ChangeShiftKey which one
    ''' to show. It is the only place that records m_IsPuttingShiftKey, so calling it is what
    ''' switches the routing used by SendFunctionKey. A caption setter passes the current flag and
    ''' so leaves the layer unchanged.
    ''' </summary>
    Private Sub SetFunctionKeyText(ByVal IsShiftKey As Boolean)

        '' FunctionButtonTextに値をセットする（通常用）
        Me.btnFunctionKey1.FunctionButtonText = m_F1KeyText
        Me.btnFunctionKey2.FunctionButtonText = m_F2KeyText
        Me.btnFunctionKey3.FunctionButtonText = m_F3KeyText
        Me.btnFunctionKey4.FunctionButtonText = m_F4KeyText
        Me.btnFunctionKey5.FunctionButtonText = m_F5KeyText
        Me.btnFunctionKey6.FunctionButtonText = m_F6KeyText
        Me.btnFunctionKey7.FunctionButtonText = m_F7KeyText
        Me.btnFunctionKey8.FunctionButtonText = m_F8KeyText
        Me.btnFunctionKey9.FunctionButtonText = m_F9KeyText
        Me.btnFunctionKey10.FunctionButtonText = m_F10KeyText
        Me.btnFunctionKey11.FunctionButtonText = m_F11KeyText
        Me.btnFunctionKey12.FunctionButtonText = m_F12KeyText

        '' ShiftButtonTextに値をセットする（shift用）
        Me.btnFunctionKey1.ShiftButtonText = m_SF1KeyText
        Me.btnFunctionKey2.ShiftButtonText = m_SF2KeyText
        Me.btnFunctionKey3.ShiftButtonText = m_SF3KeyText
        Me.btnFunctionKey4.ShiftButtonText = m_SF4KeyText
        Me.btnFunctionKey5.ShiftButtonText = m_SF5KeyText
        Me.btnFunctionKey6.ShiftButtonText = m_SF6KeyText
        Me.btnFunctionKey7.ShiftButtonText = m_SF7KeyText
        Me.btnFunctionKey8.ShiftButtonText = m_SF8KeyText
        Me.btnFunctionKey9.ShiftButtonText = m_SF9KeyText
        Me.btnFunctionKey10.ShiftButtonText = m_SF10KeyText
        Me.btnFunctionKey11.ShiftButtonText = m_SF11KeyText
        Me.btnFunctionKey12.ShiftButtonText = m_SF12KeyText

        '   'MSW0005-0321 コマンドキーのShift化 2010/9
        Me.btnFunctionKey1.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey2.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey3.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey4.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey5.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey6.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey7.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey8.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey9.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey10.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey11.ChangeShiftKey(IsShiftKey)
        Me.btnFunctionKey12.ChangeShiftKey(IsShiftKey)

        ' Recorded after the buttons have switched. The KeyDown and timer checks compare against
        ' this value, so they stop calling again once the display matches the keyboard.
        m_IsPuttingShiftKey = IsShiftKey

        BtnInvalidate()
    End Sub

    ''' <summary>
    ''' Only this click passes True, which is what lets an unshifted F1 open the form help. Clicks
    ''' are routed by the layer shown, so clicking a button while the Shift captions are displayed
    ''' raises its SF event.
    ''' </summary>
    Private Sub btnFunctionKey1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFunctionKey1.Click
        SendFunctionKey(Keys.F1, True)
    End Sub

    Private Sub btnFunctionKey2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey2.Click
        ' Clicks on F2 to F12 give the same result as the key press, including the enabled check,
        ' since both go through SendFunctionKey.
        SendFunctionKey(Keys.F2)
    End Sub

    Private Sub btnFunctionKey3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey3.Click
        SendFunctionKey(Keys.F3)
    End Sub

    Private Sub btnFunctionKey4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey4.Click
        SendFunctionKey(Keys.F4)
    End Sub

    Private Sub btnFunctionKey5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey5.Click
        SendFunctionKey(Keys.F5)
    End Sub

    Private Sub btnFunctionKey6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey6.Click
        SendFunctionKey(Keys.F6)
    End Sub

    Private Sub btnFunctionKey7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey7.Click
        SendFunctionKey(Keys.F7)
    End Sub

    Private Sub btnFunctionKey8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey8.Click
        SendFunctionKey(Keys.F8)
    End Sub

    Private Sub btnFunctionKey9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey9.Click
        SendFunctionKey(Keys.F9)
    End Sub

    Private Sub btnFunctionKey10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey10.Click
        SendFunctionKey(Keys.F10)
    End Sub

    Private Sub btnFunctionKey11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey11.Click
        SendFunctionKey(Keys.F11)
    End Sub

    Private Sub btnFunctionKey12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFunctionKey12.Click
        SendFunctionKey(Keys.F12)
    End Sub

    ''' <summary>
    ''' Chooses the event from m_IsPuttingShiftKey and the key, and raises it only when the matching
    ''' enabled flag is True; a disabled key just returns. Any key other than F1 to F12 matches no
    ''' case and does nothing. The key carries no modifier here, so the caller must bring the Shift
    ''' layer up to date first, as m_MyParentForm_KeyDown does.
    ''' </summary>
    Private Sub SendFunctionKey(ByVal DownKey As Keys, Optional ByVal F1KeyClickFlg As Boolean = False)
        ' 対象の操作が無効状態の場合、スルー
        If m_IsPuttingShiftKey Then
            Select Case DownKey
                Case Keys.F1
                    If m_SF1Enabled = False Then
                        Exit Sub
                    End If
                    ' Shifted F1 raises SF1KeyDown like the other shifted keys, with no click-flag
                    ' condition.
                    RaiseEvent SF1KeyDown()
                Case Keys.F2
                    If m_SF2Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF2KeyDown()
                Case Keys.F3
                    If m_SF3Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF3KeyDown()
                Case Keys.F4
                    If m_SF4Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF4KeyDown()
                Case Keys.F5
                    If m_SF5Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF5KeyDown()
                Case Keys.F6
                    If m_SF6Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF6KeyDown()
                Case Keys.F7
                    If m_SF7Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF7KeyDown()
                Case Keys.F8
                    If m_SF8Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF8KeyDown()
                Case Keys.F9
                    If m_SF9Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF9KeyDown()
                Case Keys.F10
                    If m_SF10Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF10KeyDown()
                Case Keys.F11
                    If m_SF11Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF11KeyDown()
                Case Keys.F12
                    If m_SF12Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent SF12KeyDown()
            End Select
        Else

            Select Case DownKey

                Case Keys.F1
                    ' Unshifted F1 acts only when F1KeyClickFlg is True, which only
                    ' btnFunctionKey1_Click passes, and then opens the form help instead of
                    ' raising an event. F1KeyDown is not raised from this method.
                    If F1KeyClickFlg = True Then
                        If m_F1Enabled = False Then
                            Exit Sub
                        End If
                        ' F1キーの場合画面のヘルプ起動
                        F1KeyDownHelp()
                    End If
                Case Keys.F2
                    If m_F2Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F2KeyDown()
                Case Keys.F3
                    If m_F3Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F3KeyDown()
                Case Keys.F4
                    If m_F4Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F4KeyDown()
                Case Keys.F5
                    If m_F5Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F5KeyDown()
                Case Keys.F6
                    If m_F6Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F6KeyDown()
                Case Keys.F7
                    If m_F7Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F7KeyDown()
                Case Keys.F8
                    If m_F8Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F8KeyDown()
                Case Keys.F9
                    If m_F9Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F9KeyDown()
                Case Keys.F10
                    If m_F10Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F10KeyDown()
                Case Keys.F11
                    If m_F11Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F11KeyDown()
                Case Keys.F12
                    If m_F12Enabled = False Then
                        Exit Sub
                    End If
                    RaiseEvent F12KeyDown()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Drops back to the unshifted layer when the form loses activation. A Shift release in another
    ''' window never reaches this form's KeyDown, and the timer polls only while the form is active,
    ''' so without this the bar would keep the Shift layer while inactive.
    ''' </summary>
    Private Sub m_MyParentForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyParentForm.Deactivate
        '   'MSW0005-0321 コマンドキーのShift化 2010/9
        SetFunctionKeyText(False)
        SetFunctionKeyEnabled(False)
    End Sub


#End Region

    ''' <summary>
    ''' Runs on every repaint of the bar: it applies the fixed height again and, when undocked, the
    ''' width, then queues repaints of the twelve buttons so they draw after the container.
    ''' </summary>
    Private Sub JalnorexFunctionControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        SetControlPosition()

        Me.btnFunctionKey1.Invalidate()
        Me.btnFunctionKey2.Invalidate()
        Me.btnFunctionKey3.Invalidate()
        Me.btnFunctionKey4.Invalidate()
        Me.btnFunctionKey5.Invalidate()
        Me.btnFunctionKey6.Invalidate()
        Me.btnFunctionKey7.Invalidate()
        Me.btnFunctionKey8.Invalidate()
        Me.btnFunctionKey9.Invalidate()
        Me.btnFunctionKey10.Invalidate()
        Me.btnFunctionKey11.Invalidate()
        Me.btnFunctionKey12.Invalidate()
    End Sub

    ''' <summary>
    ''' Splits the client width, less LeftMargin and RightMargin, into twelve equal widths with
    ''' integer division and places the buttons side by side from LeftMargin. For a client width of
    ''' 800, wb is (800 - 4 - 2) \ 12 = 66, so the buttons start at 4, 70 and so on up to 730, and
    ''' the last ends at 796; the division remainder widens the right-hand gap.
    ''' </summary>
    Private Sub JalnorexFunctionControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A client width under 18 gives wb = 0, so every button becomes zero wide at the left
        ' margin.
        Dim wb As Integer = (DisplayRectangle.Width - LeftMargin - RightMargin) \ 12

        Me.btnFunctionKey1.Left = LeftMargin
        Me.btnFunctionKey2.Left = LeftMargin + wb
        Me.btnFunctionKey3.Left = LeftMargin + wb * 2
        Me.btnFunctionKey4.Left = LeftMargin + wb * 3
        Me.btnFunctionKey5.Left = LeftMargin + wb * 4
        Me.btnFunctionKey6.Left = LeftMargin + wb * 5
        Me.btnFunctionKey7.Left = LeftMargin + wb * 6
        Me.btnFunctionKey8.Left = LeftMargin + wb * 7
        Me.btnFunctionKey9.Left = LeftMargin + wb * 8
        Me.btnFunctionKey10.Left = LeftMargin + wb * 9
        Me.btnFunctionKey11.Left = LeftMargin + wb * 10
        Me.btnFunctionKey12.Left = LeftMargin + wb * 11

        ' Each width equals the step wb, so neighbouring buttons touch with no gap between them.
        Me.btnFunctionKey1.Width = wb
        Me.btnFunctionKey2.Width = wb
        Me.btnFunctionKey3.Width = wb
        Me.btnFunctionKey4.Width = wb
        Me.btnFunctionKey5.Width = wb
        Me.btnFunctionKey6.Width = wb
        Me.btnFunctionKey7.Width = wb
        Me.btnFunctionKey8.Width = wb
        Me.btnFunctionKey9.Width = wb
        Me.btnFunctionKey10.Width = wb
        Me.btnFunctionKey11.Width = wb
        Me.btnFunctionKey12.Width = wb
    End Sub

#Region "Help処理"
    Private Sub F1KeyDownHelp()
        ' Asks the shared HelpController to show help for the parent form captured in Load; the
        ' unshifted F1 click path is what reaches it.
        HelpController.Instance.ShowFormHelp(m_MyParentForm)
    End Sub

    Private Sub SF1KeyDownHelp()
        ' Toggles item help on the parent form: when HelpController already reports item help mode
        ' it is cleared, otherwise it is switched on, so two calls in a row return to the starting
        ' mode.
        If HelpController.Instance.IsItemHelp = True Then
            '項目ヘルプ中ならば抜ける
            HelpController.Instance.ClearItemHelpMode(m_MyParentForm)
        Else
            HelpController.Instance.SetItemHelpMode(m_MyParentForm)
        End If
    End Sub
#End Region

#Region "キー押下監視ロジック"
    'MSW0005-0321 コマンドキーのShift化 2010/9
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Polls the keyboard so the bar follows Shift even without a KeyDown, in particular when
        ' Shift is released. Only the active parent form is checked, and nothing happens unless
        ' the polled state differs from m_IsPuttingShiftKey, so the layer is redrawn once per
        ' change rather than on every tick.
        If Form.ActiveForm Is m_MyParentForm Then
            ' For example, Shift released while the bar shows the Shift layer gives False against
            ' True, which restores the unshifted captions and enabled flags.
            Dim IsShift As Boolean = (GetKeyState(&H10) And &H80) <> 0
            If IsShift <> m_IsPuttingShiftKey Then
                Me.SetFunctionKeyText(IsShift)
                Me.SetFunctionKeyEnabled(IsShift)
            End If
        End If
    End Sub

#End Region


End Class
