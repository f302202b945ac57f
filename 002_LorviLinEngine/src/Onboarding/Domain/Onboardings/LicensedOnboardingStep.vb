Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings
    ''' <summary>
    ''' A later step of a tour, shown when the step before it is completed. The tour's flag was cleared
    ''' by its first step, so only the licence decides.
    ''' </summary>
    Public MustInherit Class LicensedOnboardingStep
        Implements IOnboarding

        Private ReadOnly _featureManager As IFeatureManager

        Protected Sub New(featureManager As IFeatureManager)
            _featureManager = featureManager
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _featureManager.HasLicenseAndIsActivated()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
        End Sub
    End Class
End Namespace
