''' <summary>
''' 共通シート
''' </summary>
Public Class JalnorexSheetEx
    Inherits GrapeCity.Win.ElTabelle.Sheet

    ''' <summary>セルごとのツールチップ情報</summary>
    Public Property CustomToolTipInfo() As Jalnorex.Pap05.Framework.Data.SheetToolTipDataCollection

    ''' <summary>フォーカスのあるセルの背景色</summary>
    Public Property FocusBackColor() As Color
        Get
            ' Backed by the grid's default cell style, so it applies to every cell that has no
            ' style of its own.
            Return Me.Grid.DefaultCellStyle.SelectionBackColor
        End Get
        Set(ByVal value As Color)
            Me.Grid.DefaultCellStyle.SelectionBackColor = value
            ' Selection text takes the normal fore color, so a focused cell changes only its
            ' background. A later change to the default ForeColor is not followed.
            Me.Grid.DefaultCellStyle.SelectionForeColor = Me.Grid.DefaultCellStyle.ForeColor
        End Set
    End Property

    ''' <summary>固定セルの背景色</summary>
    Public Property HoldBackColor() As Color

    ''' <summary>固定セルの文字色</summary>
    Public Property HoldForeColor() As Color

    ''' <summary>ツールチップを下に表示する位置の割合</summary>
    Public Property ToolTipDisplayPositionLowerRate() As Decimal

    ''' <summary>
    ''' データベースの値をセルに設定する
    ''' </summary>
    ''' <param name="position">セル位置</param>
    ''' <param name="value">値(Nothing、DBNull可)</param>
    ''' <param name="allowNull">Trueの場合はNullをそのまま、Falseの場合は空文字を設定する</param>
    ''' <param name="truncate">Trueの場合はセルの桁数を超える分を切り捨てる</param>
    ''' <param name="overflowMessage">桁数を超えた場合(切り捨てない時)の例外のメッセージ</param>
    Public Sub SetDBValue(ByVal position As GrapeCity.Win.ElTabelle.Position, ByVal value As Object,
                          ByVal allowNull As Boolean, ByVal truncate As Boolean, ByVal overflowMessage As String)
        ' Nothing and DBNull are treated alike. With allowNull the cell gets DBNull, otherwise an
        ' empty string, and no length check is made.
        If value Is Nothing OrElse IsDBNull(value) Then
            Me(position.Column, position.Row) = If(allowNull, CObj(DBNull.Value), String.Empty)
            Return
        End If
        ' Any other value is stored as its ToString text, so numbers and dates become strings.
        Dim text As String = value.ToString()
        Dim maxLength As Integer = Me.ColumnMaxLength(position.Column)
        ' Length counts characters, not bytes. If ColumnMaxLength gives 5, the text abcdefg
        ' becomes abcde when truncate is True. When truncate is False it raises OverflowException
        ' and the cell is left unchanged.
        If text.Length > maxLength Then
            If Not truncate Then
                Throw New OverflowException(overflowMessage)
            End If
            text = text.Substring(0, maxLength)
        End If
        Me(position.Column, position.Row) = text
    End Sub

End Class
