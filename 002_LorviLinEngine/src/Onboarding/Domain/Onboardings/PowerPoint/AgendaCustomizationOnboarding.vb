' Gates the agenda customization onboarding on a per-feature record kept by the shown-onboarding
' service, keyed by a fixed feature name, and on the active presentation not being protected.
Imports LorviLin.Engine.Onboarding.Infra
Imports LorviLin.Engine.Tools.Extensions

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class AgendaCustomizationOnboarding
        Implements IOnboarding

        ''' <summary>
        ''' Key shared by HasToBeShown and MarkAsShown; both calls must use the same string for the
        ''' record to match.
        ''' </summary>
        Private Const FeatureName As String = "CustomizeAgenda"

        Private ReadOnly _shownOnboardingService As IShownOnboardingService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New(shownOnboardingService As IShownOnboardingService, application As Microsoft.Office.Interop.PowerPoint.Application)
            _shownOnboardingService = shownOnboardingService
            _application = application
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' The protection check runs only when the service still reports the feature as
            ' pending, and it reads ActivePresentation directly, so it assumes a presentation is
            ' open.
            Return _shownOnboardingService.HasToBeShown(FeatureName) AndAlso
                   Not _application.ActivePresentation.IsProtected()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(FeatureName)
        End Sub
    End Class
End Namespace
