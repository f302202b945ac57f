Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.PowerPoint
    ''' <summary>A later step of the general PowerPoint tour.</summary>
    Public Class PowerPointGeneralOnboardingPart3
        Inherits LicensedOnboardingStep

        Public Sub New(featureManager As IFeatureManager)
            MyBase.New(featureManager)
        End Sub
    End Class
End Namespace
