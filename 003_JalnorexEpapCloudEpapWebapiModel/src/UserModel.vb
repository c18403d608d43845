''' <summary>
''' Holds one user's identifiers, group, names and permission flags, plus an accounting-software
''' category and the inherited return code and message. It has no constructor of its own, so strings
''' stay Nothing and flags stay False until they are set.
''' </summary>
Public Class UserModel
    Inherits ResultModel

    Public Property UserID As String

    Public Property InternalID As Integer
    Public Property GroupID As String
    Public Property GroupKbn As String
    Public Property UserName As String
    Public Property Represent As Boolean
    Public Property RepresentPermission As Boolean
    Public Property UserNameRyakusyo As String

    ''' <summary>管理者権限判断用</summary>
    Public Property AdminiPermission As Boolean

    ''' <summary>権限の参照・設定判断用</summary>
    Public Property FuncPermissionFlg As Boolean

    ''' <summary>顧問先情報の参照・設定判断用</summary>
    Public Property KomonsakiPermissionFlg As Boolean

    ''' <summary>顧問先ユーザー区分</summary>
    Public Property KomonsakiUserKbn As Boolean

    ''' <summary>会計ソフト区分(AF)</summary>
    Public Property KeiriSystemKbn As String

End Class
