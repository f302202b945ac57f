' Value type holding a certificate's thumbprint and expiry date, built directly or from an
' X509Certificate2 whose NotAfter becomes ExpiryDate.
Imports System.Security.Cryptography.X509Certificates

Namespace Tools.AutoUpdate.Certificates
Public Structure Certificate
    Public Sub New(ByVal expiryDate As Date, ByVal thumbprint As String)
        Me.ExpiryDate = expiryDate
        Me.Thumbprint = thumbprint
    End Sub

    Public Sub New(ByVal x509Certificate2 As X509Certificate2)
        Me.Thumbprint = x509Certificate2.Thumbprint
        Me.ExpiryDate = x509Certificate2.NotAfter
    End Sub

    Public Property ExpiryDate As Date
    Public Property Thumbprint As String
End Structure
End Namespace
