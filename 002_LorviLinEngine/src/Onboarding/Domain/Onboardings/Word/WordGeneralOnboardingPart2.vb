Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Word
    ''' <summary>
    ''' A later step of the general Word tour, shown when the step before it is completed. The tour's flag
    ''' was cleared by its first step, so only the licence decides.
    ''' </summary>
    Public Class WordGeneralOnboardingPart2
        Implements IOnboarding

        Private ReadOnly _featureManager As IFeatureManager

        Public Sub New(featureManager As IFeatureManager)
            _featureManager = featureManager
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _featureManager.HasLicenseAndIsActivated()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
        End Sub
    End Class
End Namespace
