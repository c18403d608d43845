Namespace Library

    ''' <summary>
    ''' 設定値(レジストリ HKEY_CURRENT_USER\Software\Jalnorex\Pap05\セクション)の読み込み
    ''' </summary>
    Public NotInheritable Class RegUtil

        ''' <summary>設定のルートキー</summary>
        Public Const RootKey As String = "Software\Jalnorex\Pap05"

        ''' <summary>
        ''' The constructor is private, so no instance is created and the class is used only through
        ''' its Shared functions.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' 文字列の設定値を返す(無い場合は空文字)
        ''' </summary>
        Public Shared Function GetSettingString(ByVal section As String, ByVal key As String) As String
            ' OpenSubKey opens the section read-only under the current user's hive, and Using
            ' closes it on every exit; a section that does not exist yet gives Nothing.
            Using reg As RegistryKey = Registry.CurrentUser.OpenSubKey(RootKey & "\" & section)
                If reg Is Nothing Then
                    Return String.Empty
                End If
                ' GetValue returns Nothing for a value that is absent from an existing key, so
                ' NStr gets Nothing in that case.
                Return Strings.NullReplace.NStr(reg.GetValue(key))
            End Using
        End Function

        ''' <summary>
        ''' 数値の設定値を返す(無い場合、数値でない場合は0)
        ''' </summary>
        Public Shared Function GetSettingInteger(ByVal section As String, ByVal key As String) As Integer
            ' The value is read as a string first and then converted, so a value written as the
            ' text "15" is read back as 15.
            Return Strings.NullReplace.NInt(GetSettingString(section, key))
        End Function

    End Class

End Namespace
