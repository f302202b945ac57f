Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Excel
    ''' <summary>A later step of the general Excel tour.</summary>
    Public Class ExcelGeneralOnboardingPart2
        Inherits LicensedOnboardingStep

        Public Sub New(featureManager As IFeatureManager)
            MyBase.New(featureManager)
        End Sub
    End Class
End Namespace
