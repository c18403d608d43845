Namespace Data

    ''' <summary>
    ''' ユーザー設定(ユーザー情報テーブル USR_USER の1行)
    ''' </summary>
    <Serializable()>
    Public Class UserSetteiData

        ''' <summary>ユーザーID(該当なしの場合は空文字)</summary>
        Public Property UserID As String = String.Empty

        ''' <summary>改廃前のユーザーID</summary>
        Public Property MotoUserID As String = String.Empty

        ''' <summary>
        ''' Starts as an empty string, like the other string properties here, so a new instance
        ''' never holds Nothing until someone assigns it.
        ''' </summary>
        Public Property UserName As String = String.Empty

        Public Property UserNameRyakusyo As String = String.Empty

        Public Property Password As String = String.Empty

        ''' <summary>
        ''' The Boolean flags AdminiPermission and KomonsakiUserKbn start as False.
        ''' </summary>
        Public Property AdminiPermission As Boolean

        Public Property KomonsakiUserKbn As Boolean

        Public Property WindowsAccount As String = String.Empty

        Public Property WindowsPassword As String = String.Empty

        ''' <summary>
        ''' KeiriSystemKbn and InternalID start at 0.
        ''' </summary>
        Public Property KeiriSystemKbn As Integer

        Public Property InternalID As Integer

    End Class

    ''' <summary>
    ''' 事務所のユーザー設定の一覧
    ''' </summary>
    <Serializable()>
    Public Class UserSetteiResultData

        ''' <summary>ユーザー設定(テーブル0: USR_USER の行)</summary>
        Public Property UserSetteiDs As DataSet

    End Class

    ''' <summary>
    ''' ヒロバのログイン情報
    ''' </summary>
    <Serializable()>
    Public Class HirobaLoginData

        ''' <summary>
        ''' Starts at 0, not MEMBER_SAVE, so an unset instance matches no named HirobaMember value.
        ''' </summary>
        Public Property HirobaMemberSetting As FwkConst.HirobaMember

        Public Property HirobaUserID As String = String.Empty

        Public Property HirobaPassword As String = String.Empty

    End Class

End Namespace
