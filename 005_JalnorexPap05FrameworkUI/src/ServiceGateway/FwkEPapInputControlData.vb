Imports Jalnorex.Pap05.Framework.Library

Namespace ServiceGateway

    ''' <summary>
    ''' e-PAP入力制御の設定
    ''' </summary>
    Public NotInheritable Class FwkEPapInputControlData

        ''' <summary>
        ''' Single shared instance. It holds no state, so each call reads the setting again.
        ''' </summary>
        Public Shared ReadOnly Property Instance() As New FwkEPapInputControlData

        Private Sub New()
        End Sub

        ''' <summary>
        ''' 右Ctrlキーを F10 キーの代わりに使えるかどうか(設定 EPapInputControl\RightControlKeyReplace が 1)
        ''' </summary>
        Public Function CanUseRightControlKeyReplace() As Boolean
            ' Only a stored value of 1 enables the replacement. Any other value, including 0,
            ' gives False.
            Return RegUtil.GetSettingInteger("EPapInputControl", "RightControlKeyReplace") = 1
        End Function

    End Class

End Namespace
