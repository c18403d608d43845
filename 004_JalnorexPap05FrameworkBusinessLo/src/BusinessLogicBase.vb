''' <summary>
''' 業務ロジックの基底クラス
''' </summary>
Public MustInherit Class BusinessLogicBase
End Class
