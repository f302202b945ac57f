' Turns a license status into a user message: the three expiry statuses share one expired text,
' and any other status is formatted into the wrong-key text.
Imports LorviLin.Common.Language
Imports LogicNP.CryptoLicensing

Namespace Tools.Licensing
Public Module LicenseStatusExtensions
    <Runtime.CompilerServices.Extension>
    Public Function UserFriendlyMessage(ByVal status As LicenseStatus) As String
        If status = LicenseStatus.EvaluationExpired Or status = LicenseStatus.Expired Or status = LicenseStatus.CumulativeRunTimeExceeded Then
            Return Messages.Instance.Licensing.LicenseExpired
        End If

        Return String.Format(Messages.Instance.Licensing.WrongKey, status)
    End Function
End Module
End Namespace
