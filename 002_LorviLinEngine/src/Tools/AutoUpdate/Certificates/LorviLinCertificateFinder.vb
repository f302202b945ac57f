Imports System.Security.Cryptography.X509Certificates
Imports LorviLin.Common.Extensions

Namespace Tools.AutoUpdate.Certificates

    ''' <summary>
    ''' Collects trusted-publisher certificates whose subject mentions LorviLin, skipping
    ''' macro-signing ones and the excluded thumbprint.
    ''' </summary>
    Public Class LorviLinCertificateFinder
        Implements ILorviLinCertificateFinder

        Private Const TrustedPublisher As StoreName = StoreName.TrustedPublisher

        ' This certificate must NEVER be marked as an LorviLin certificate otherwise it'll always be used to check for update deactivation
        Private Const LorviLinPlusCertificateThumbprint As String = "CBE610216E16E5A532FD60C70E774A9D1F1D665D"

        Public Function GetLorviLinCertificates(ByVal location As StoreLocation) As List(Of Certificate) Implements ILorviLinCertificateFinder.GetLorviLinCertificates
            Dim store As New X509Store(TrustedPublisher, location)
            Try
                ' Read-only access is enough; the Finally closes the store even when enumeration
                ' throws.
                store.Open(OpenFlags.ReadOnly)
                Return GetLorviLinCertificates(store)
            Finally
                store.Close()
            End Try
        End Function

        Private Shared Function IsLorviLinPlusCertificate(thumbprint As String) As Boolean
            ' Ordinal and case-insensitive, so upper- and lower-case hex thumbprints match.
            Dim isLorviLinPlus As Boolean = String.Compare(thumbprint, LorviLinPlusCertificateThumbprint, StringComparison.OrdinalIgnoreCase) = 0
            Return isLorviLinPlus
        End Function

        Private Shared Function GetLorviLinCertificates(openStore As X509Store) As List(Of Certificate)
            Dim lorvilinCertificates As New List(Of Certificate)
            ' An empty store gives an empty list, never Nothing.
            For Each x509 In openStore.Certificates
                ' All three tests must pass: a subject holding both "lorvilin" and "macro" is
                ' skipped.
                If x509.Subject.ContainsWithStringComparison("lorvilin", StringComparison.OrdinalIgnoreCase) AndAlso Not x509.Subject.ContainsWithStringComparison("macro", StringComparison.OrdinalIgnoreCase) AndAlso Not IsLorviLinPlusCertificate(x509.Thumbprint) Then
                    Dim lorviLinCertificate As Certificate = New Certificate(x509)
                    lorvilinCertificates.Add(lorviLinCertificate)
                    Common.Logging.Log.Info($"Found LorviLin certificate with thumbprint {lorviLinCertificate.Thumbprint}")
                End If
            Next
            Return lorvilinCertificates
        End Function
    End Class
End Namespace
