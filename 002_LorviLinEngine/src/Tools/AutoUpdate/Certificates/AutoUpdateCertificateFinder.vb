' Finds the LorviLin certificates in the current user's store through the injected finder and
' selects the one that expires last. GetThumbprintOfCertificateWithMaxExpiryDate builds on
' GetCertificates, which only logs an error when the list is empty and returns it unchanged.
Imports System.Security.Cryptography.X509Certificates
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace Tools.AutoUpdate.Certificates
Public Class AutoUpdateCertificateFinder
    Implements IAutoUpdateCertificateFinder

    Private ReadOnly _lorviLinCertificateFinder As ILorviLinCertificateFinder

    Public Sub New(ByVal lorviLinCertificateFinder As ILorviLinCertificateFinder)
        If lorviLinCertificateFinder Is Nothing Then
            Throw New ArgumentNullException(NameOf(lorviLinCertificateFinder))
        End If
        _lorviLinCertificateFinder = lorviLinCertificateFinder
    End Sub


    Public Function GetCertificates() As List(Of Certificate) Implements IAutoUpdateCertificateFinder.GetCertificates
        Dim certificates = _lorviLinCertificateFinder.GetLorviLinCertificates(StoreLocation.CurrentUser)
        If Not certificates.Any Then
            Log.Error("No certificate found!")
        End If
        Return certificates
    End Function

    Public Function GetThumbprintOfCertificateWithMaxExpiryDate() As String Implements IAutoUpdateCertificateFinder.GetThumbprintOfCertificateWithMaxExpiryDate
        Dim certificates As List(Of Certificate) = GetCertificates()

        ' With an empty list, Max over non-nullable dates throws InvalidOperationException, so
        ' this method needs at least one certificate.
        Dim maxDate = certificates.Select(Function(cert) cert.ExpiryDate).Max()
        ' When several certificates share the latest expiry date, the first in list order wins.
        Dim mostRecentCertificate = certificates.First(Function(cert) cert.ExpiryDate = maxDate)
        Log.Info($"Most recent LorviLin certificate found has thumbprint {mostRecentCertificate.Thumbprint} and expires on {mostRecentCertificate.ExpiryDate}")
        Return mostRecentCertificate.Thumbprint
    End Function
End Class
End Namespace
