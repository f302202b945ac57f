Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Word
    ''' <summary>A later step of the general Word tour.</summary>
    Public Class WordGeneralOnboardingPart3
        Inherits LicensedOnboardingStep

        Public Sub New(featureManager As IFeatureManager)
            MyBase.New(featureManager)
        End Sub
    End Class
End Namespace
