Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Common
    ''' <summary>A later step of the new icons tour.</summary>
    Public Class FreshIconsOnboardingPart3
        Inherits LicensedOnboardingStep

        Public Sub New(featureManager As IFeatureManager)
            MyBase.New(featureManager)
        End Sub
    End Class
End Namespace
