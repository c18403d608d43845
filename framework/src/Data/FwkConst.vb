Namespace Data

    ''' <summary>
    ''' フレームワーク共通の定数
    ''' </summary>
    Public NotInheritable Class FwkConst

        ''' <summary>
        ''' Holds only enums, and the private constructor prevents instances.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>処理結果</summary>
        Public Enum ReturnCode
            ''' <summary>
            ''' Succeed is 0, which is also the value of a ReturnCode field that was never set.
            ''' </summary>
            Succeed = 0
            Failed = 1
        End Enum

        ''' <summary>端末の種別</summary>
        Public Enum LocalType
            ''' <summary>
            ''' SERVER is the value LoginDemo passes to FwkLoginLogic.Login.
            ''' </summary>
            SERVER = 0
            REMOTE_PC = 1
            MOBILE_USER = 2
            MOBILE_PC = 3
        End Enum

        ''' <summary>ヒロバ会員情報の設定</summary>
        Public Enum HirobaMember
            ''' <summary>
            ''' The only member. An unset HirobaMember field holds 0, which matches no named value.
            ''' </summary>
            MEMBER_SAVE = 1
        End Enum

    End Class

End Namespace
