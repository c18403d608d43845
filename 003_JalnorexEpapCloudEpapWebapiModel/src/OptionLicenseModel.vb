''' <summary>
''' Describes one option license within a subsystem. It holds the subsystem and option IDs and
''' names, two display flags, two sort orders (one for the subsystem and one for the option), and a
''' validity period from StartDate to EndDate, plus the inherited return code and message.
''' </summary>
Public Class OptionLicenseModel
    Inherits ResultModel
    ''' <summary>サブシステムID</summary>
    Public Property SubSystemID As String

    ''' <summary>オプションナンバー</summary>
    Public Property OptionLicenseID As String

    ''' <summary>サブシステム名</summary>
    Public Property SubSystemName As String

    ''' <summary>サブシステムソート</summary>
    Public Property SubSystemSortNumber As Integer

    ''' <summary>オプション名称</summary>
    Public Property OptionLicenseName As String

    ''' <summary>バージョン＆ライセンス情報の表示フラグ</summary>
    Public Property IsVersionInfoDisplay As Boolean

    ''' <summary>オプションの表示フラグ</summary>
    Public Property IsOptionLiscenseInfoDisplay As Boolean

    ''' <summary>表示順</summary>
    Public Property SortNumber As Integer

    ''' <summary>期間（開始年月日）</summary>
    Public Property StartDate As Date

    ''' <summary>期間（終了年月日）</summary>
    Public Property EndDate As Date
End Class
