' Lists the certificates used for auto-update and returns the thumbprint of the one with the
' latest expiry date.
Namespace Tools.AutoUpdate.Certificates
Public Interface IAutoUpdateCertificateFinder
    Function GetCertificates() As List(Of Certificate)
    Function GetThumbprintOfCertificateWithMaxExpiryDate() As String
End Interface
End Namespace
