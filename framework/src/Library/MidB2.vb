Imports System.Text

Namespace Library.Strings

    ''' <summary>
    ''' バイト単位(Shift_JIS)の文字列操作
    ''' </summary>
    Public Module ByteString

        ''' <summary>
        ''' Code page 932 is Shift_JIS, and all byte counts come from it; for example, an ASCII
        ''' letter counts 1 byte and kana or kanji count 2.
        ''' </summary>
        Private ReadOnly ShiftJis As Encoding = Encoding.GetEncoding(932)

        ''' <summary>
        ''' 文字列の start バイト目(1から)から byteLength バイトを取り出す。
        ''' 2バイト文字の途中で切れる場合、その文字は含めない。
        ''' </summary>
        Public Function MidB2(ByVal text As String, ByVal start As Integer, ByVal byteLength As Integer) As MidBResult
            Dim result As New StringBuilder
            Dim position As Integer = 1
            ' Nothing is read as an empty string. position is the 1-based byte offset where c
            ' begins, and a character that begins before start is skipped even if its bytes reach
            ' past start. Example: "aあb" with start 3 and byteLength 2 gives "b", because あ
            ' occupies bytes 2 and 3. With start 1 and byteLength 2 it gives "a", because あ would
            ' end at byte 3.
            For Each c As Char In If(text, String.Empty)
                Dim size As Integer = ShiftJis.GetByteCount(c.ToString())
                If position >= start Then
                    If position + size - start > byteLength Then
                        Exit For
                    End If
                    result.Append(c)
                End If
                position += size
            Next
            Return New MidBResult(result.ToString())
        End Function

    End Module

    ''' <summary>
    ''' MidB2 の結果
    ''' </summary>
    Public Class MidBResult

        Public Sub New(ByVal value As String)
            Me.Value = value
        End Sub

        ''' <summary>取り出した文字列</summary>
        Public ReadOnly Property Value As String

    End Class

End Namespace
