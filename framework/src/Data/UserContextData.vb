Namespace Data

    ''' <summary>
    ''' ログイン中の事務所と利用者
    ''' </summary>
    <Serializable()>
    Public Class UserContextData

        ''' <summary>事務所ID</summary>
        Public Property JimushoID As String

        ''' <summary>利用者</summary>
        Public Property User As New UserData

    End Class

    ''' <summary>
    ''' ログイン中の利用者
    ''' </summary>
    <Serializable()>
    Public Class UserData

        ''' <summary>ユーザーID</summary>
        Public Property UserID As String

        ''' <summary>パスワード</summary>
        Public Property Password As String

        ''' <summary>グループ区分</summary>
        Public Property GroupKbn As String

    End Class

End Namespace
