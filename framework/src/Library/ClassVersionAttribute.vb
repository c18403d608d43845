Namespace Library.Attribute

    ''' <summary>
    ''' クラスのバージョンを表す属性
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=False)>
    Public NotInheritable Class ClassVersionAttribute
        Inherits System.Attribute

        ''' <summary>
        ''' Stores the version text exactly as given, with no format check, and Version returns it.
        ''' </summary>
        Public Sub New(ByVal version As String)
            Me.Version = version
        End Sub

        ''' <summary>バージョン</summary>
        Public ReadOnly Property Version As String

    End Class

End Namespace
