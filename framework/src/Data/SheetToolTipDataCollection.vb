Namespace Data

    ''' <summary>
    ''' シートのセルごとのツールチップ情報の一覧
    ''' </summary>
    <Serializable()>
    Public Class SheetToolTipDataCollection
        Inherits System.Collections.CollectionBase
    End Class

End Namespace
