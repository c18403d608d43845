Namespace Data

    ''' <summary>
    ''' ログイン処理の結果
    ''' </summary>
    <Serializable()>
    Public Class LoginResultData

        ''' <summary>
        ''' Sets code and message only. UserInfo stays Nothing unless a caller assigns it
        ''' afterwards.
        ''' </summary>
        Public Sub New(ByVal code As FwkConst.ReturnCode, ByVal message As String)
            Me.Code = code
            Me.Message = message
        End Sub

        ''' <summary>結果コード</summary>
        Public Property Code As FwkConst.ReturnCode

        ''' <summary>メッセージ</summary>
        Public Property Message As String

        ''' <summary>ユーザー情報(テーブル User)</summary>
        Public Property UserInfo As DataSet

    End Class

End Namespace
