''' <summary>
''' Holds one subsystem's contract: its ID and name, the contracted license count, a start and end
''' date, and a free-period flag, along with the inherited return code and message.
''' </summary>
Public Class SystemControlModel
    Inherits ResultModel
    ''' <summary>サブシステムID</summary>
    Public Property SubSystemID As String

    ''' <summary>サブシステム名</summary>
    Public Property SubSystemName As String

    ''' <summary>契約ライセンス数</summary>
    Public Property LicenseCount As Integer

    ''' <summary>期間（開始年月日）</summary>
    Public Property StartDate As Date

    ''' <summary>期間（終了年月日）</summary>
    Public Property EndDate As Date

    ''' <summary>無料期間中</summary>
    Public Property IsFreeLicense As Boolean
End Class
