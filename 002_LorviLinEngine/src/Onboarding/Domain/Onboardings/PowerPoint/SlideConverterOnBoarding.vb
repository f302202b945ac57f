' Decides whether the slide converter onboarding is due from the shown-onboarding service record
' under a fixed key, the license check and the active presentation not being protected, and
' records it as shown under the same key.
Imports LorviLin.Engine.Onboarding.Infra
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class SlideConverterOnboarding
        Implements IOnboarding

        ''' <summary>
        ''' Key shared by HasToBeShown and MarkAsShown so the query and the record refer to the same
        ''' entry.
        ''' </summary>
        Private Const FeatureName As String = "SlideConverter"

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _featureManager As IFeatureManager
        Private ReadOnly _shownOnboardingService As IShownOnboardingService

        Public Sub New(shownOnboardingService As IShownOnboardingService, application As Microsoft.Office.Interop.PowerPoint.Application, featureManager As IFeatureManager)
            _shownOnboardingService = shownOnboardingService
            _application = application
            _featureManager = featureManager
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' Checks stop at the first False: service record, then license, then protection;
            ' reaching the last one assumes a presentation is open, since ActivePresentation is
            ' read directly rather than through TryGetActivePresentation.
            Return _shownOnboardingService.HasToBeShown(FeatureName) AndAlso
                   _featureManager.HasLicenseAndIsActivated() AndAlso
                   Not _application.ActivePresentation.IsProtected()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(FeatureName)
        End Sub
    End Class
End Namespace
