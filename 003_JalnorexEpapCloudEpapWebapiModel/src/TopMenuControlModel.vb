''' <summary>
''' Describes the top menu for a login group: a unit category, group-level flags for the corporate,
''' individual and year-end adjustment menus, and a list of clients. Each client entry carries its
''' own name, its reading and its own copy of the three flags. The constructor creates an empty list
''' so that entries can be added directly.
''' </summary>
Public Class TopMenuControlModel
    Inherits ResultModel

    ''' <summary>ログイングループID</summary>
    Public Property LoginGroupID As String

    ''' <summary>単位区分</summary>
    Public Property TaniKbn As String

    ''' <summary>法人メニューの利用フラグ</summary>
    Public Property UseHojinMenu As Boolean

    ''' <summary>個人メニューの利用フラグ</summary>
    Public Property UseKojinMenu As Boolean

    ''' <summary>年末調整メニューの利用フラグ</summary>
    Public Property UseNenmatsuMenu As Boolean

    ''' <summary>顧問先リスト</summary>
    Public Property Komonsakis As List(Of TopMenuKomonsaki)

    Public Sub New()
        Me.Komonsakis = New List(Of TopMenuKomonsaki)
    End Sub
End Class

''' <summary>
''' Unlike the other models here, this class does not inherit ResultModel, so entries carry no
''' return code or message.
''' </summary>
Public Class TopMenuKomonsaki
    ''' <summary>顧問先グループID</summary>
    Public Property KomonsakiGroupID As String

    ''' <summary>顧問先名</summary>
    Public Property KomonsakiName As String

    ''' <summary>顧問先名(ふりがな)</summary>
    Public Property KomonsakiNameRuby As String

    ''' <summary>法人メニューの利用フラグ</summary>
    Public Property UseHojinMenu As Boolean

    ''' <summary>個人メニューの利用フラグ</summary>
    Public Property UseKojinMenu As Boolean

    ''' <summary>年末調整メニューの利用フラグ</summary>
    Public Property UseNenmatsuMenu As Boolean
End Class
