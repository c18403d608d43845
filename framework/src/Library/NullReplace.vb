Namespace Library.Strings

    ''' <summary>
    ''' Null(Nothing, DBNull)を既定値に置き換える
    ''' </summary>
    Public NotInheritable Class NullReplace

        Private Sub New()
        End Sub

        ''' <summary>文字列にする(Null は空文字)</summary>
        Public Shared Function NStr(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return String.Empty
            End If
            Return value.ToString()
        End Function

        ''' <summary>数値にする(Null、数値でないものは0)</summary>
        Public Shared Function NInt(ByVal value As Object) As Integer
            Dim text As String = NStr(value)
            ' This check runs before parsing because NStr(True) is "True", which neither TryParse
            ' accepts; without it, True would give 0 instead of 1.
            If TypeOf value Is Boolean Then
                Return If(CBool(value), 1, 0)
            End If
            Dim result As Integer
            If Integer.TryParse(text, result) Then
                Return result
            End If
            Dim number As Decimal
            ' The Decimal fallback truncates toward zero, so "12.9" gives 12 and "-3.7" gives -3.
            ' A value beyond Integer range, such as "3000000000", passes TryParse, and CInt then
            ' throws OverflowException.
            If Decimal.TryParse(text, number) Then
                Return CInt(Math.Truncate(number))
            End If
            Return 0
        End Function

        ''' <summary>真偽値にする(Null、判定できないものは False。数値は0以外が True)</summary>
        Public Shared Function NBool(ByVal value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then
                Return False
            End If
            If TypeOf value Is Boolean Then
                Return CBool(value)
            End If
            Dim text As String = value.ToString().Trim()
            Dim result As Boolean
            If Boolean.TryParse(text, result) Then
                Return result
            End If
            ' Text other than "True" or "False" goes through NInt. For example, "1" gives True,
            ' "0" and "abc" give False, and "0.5" truncates to 0 and gives False.
            Return NInt(text) <> 0
        End Function

    End Class

End Namespace
