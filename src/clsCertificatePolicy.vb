Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Public Class clsCertificatePolicy
    ' Server certificate check for ServicePointManager (basMain.Main): only a certificate without
    ' policy errors is accepted.
    Public Function ValidateCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function
End Class
