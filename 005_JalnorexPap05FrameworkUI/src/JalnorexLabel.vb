''' <summary>
''' 共通ラベル
''' </summary>
Public Class JalnorexLabel
    Inherits Infragistics.Win.Misc.UltraLabel
End Class
