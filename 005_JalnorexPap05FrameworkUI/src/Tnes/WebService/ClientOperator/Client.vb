Namespace Tnes.WebService.ClientOperator

    ''' <summary>
    ''' クライアント情報(setClient の結果)
    ''' </summary>
    <Serializable(), System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")>
    Public Class Client
    End Class

End Namespace
