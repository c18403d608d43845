' Decides whether an HTTPS server certificate is accepted: it is accepted only when the reported
' problem code is zero.
Option Strict Off
Option Explicit On

Public Class YurikagoPolicy
    Implements System.Net.ICertificatePolicy

    '
    '認証設定をする
    '
    Public Function CheckValidationResult( _
        ByVal srvPoint As System.Net.ServicePoint, _
        ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate, _
        ByVal request As System.Net.WebRequest, _
        ByVal certificateProblem As Integer) As Boolean _
        Implements System.Net.ICertificatePolicy.CheckValidationResult

        ' A nonzero code rejects the certificate, and the service point, certificate and request
        ' are never examined.
        Return certificateProblem = 0
    End Function

End Class
