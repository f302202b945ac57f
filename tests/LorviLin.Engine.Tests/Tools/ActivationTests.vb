Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Tools.Licensing
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' Activation from the activation screen: a licence code that the licence library does not
    ''' accept activates nothing.
    ''' </summary>
    Public Class ActivationTests
        <Fact>
        Public Sub ALicenceCodeThatDoesNotValidateActivatesNothing()
            Assert.False(ActivationController.ActivateLorviLin("not-a-licence-code"))
            Assert.False(LicensingModule.GetLicensingSystem().IsActivatedWithValidLicense(False))
        End Sub
    End Class
End Namespace
