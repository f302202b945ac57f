' Finds the program's certificates in a given X509 store location, such as CurrentUser or
' LocalMachine.
Imports System.Security.Cryptography.X509Certificates

Namespace Tools.AutoUpdate.Certificates
Public Interface ILorviLinCertificateFinder
    Function GetLorviLinCertificates(location As StoreLocation) As List(Of Certificate)
End Interface
End Namespace
