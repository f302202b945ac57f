Imports LogicNP.CryptoLicensing
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Licensing
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' The licence gate tells an expired licence from a wrong one.
    ''' </summary>
    Public Class LicenseStatusTests
        <Fact>
        Public Sub ExpiredStatusesShareTheExpiryMessageAndOthersNameTheStatus()
            Assert.Equal(Messages.Instance.Licensing.LicenseExpired, LicenseStatus.Expired.UserFriendlyMessage())
            Assert.Equal(Messages.Instance.Licensing.LicenseExpired, LicenseStatus.EvaluationExpired.UserFriendlyMessage())
            Assert.Equal(String.Format(Messages.Instance.Licensing.WrongKey, LicenseStatus.InvalidSignature), LicenseStatus.InvalidSignature.UserFriendlyMessage())
        End Sub
    End Class
End Namespace
