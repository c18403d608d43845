' Example: gets an attestation key for a member ID and password and checks it, printing both answers.
' Usage: AttestationDemo.exe <service url> <member ID> <password>
Imports Jalnorex.Pap05.Framework.UI.Tnes.WebService.Attestation

Public Module Program

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: AttestationDemo <service url> <member ID> <password>")
            Return 2
        End If
        Using client As New attestation()
            client.Url = args(0)
            Dim account As Account = client.getAttestationKey(args(1), args(2))
            Console.WriteLine("getAttestationKey: AttestationKey=" & account.AttestationKey & " ErrorCode=" & account.ErrorCode)
            Console.WriteLine("checkAttestationKey: " & client.checkAttestationKey(account.AttestationKey))
        End Using
        Return 0
    End Function

End Module
