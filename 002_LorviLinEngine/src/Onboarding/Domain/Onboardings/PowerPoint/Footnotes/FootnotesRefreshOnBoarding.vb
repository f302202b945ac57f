' Decides whether the footnote refresh onboarding is due: it must still be pending in the
' shown-onboarding service, a presentation must be open, and the agenda must be set up unless the
' user is not an admin with preview or integrator. MarkAsShown records the same name.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Onboarding.Infra
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.PowerPoint.Footnotes
    Public Class FootnotesRefreshOnBoarding
        Implements IOnboarding

        ''' <summary>
        ''' Key used for both the pending query and the shown record; the attribute tags it as
        ''' serialized in SystemState.
        ''' </summary>
        <SerializedIn("SystemState", Method.SystemState, "")>
        Private Const Name As String = "Footnote Refresh"

        Private ReadOnly _shownOnboardingService As IShownOnboardingService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _optionSystem As IOptionSystem

        Public Sub New(shownOnboardingService As IShownOnboardingService, application As Microsoft.Office.Interop.PowerPoint.Application, optionSystem As IOptionSystem)
            _shownOnboardingService = shownOnboardingService
            _application = application
            _optionSystem = optionSystem
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' Compared with Nothing before use, so no open presentation yields False and
            ' IsAgendaSetUp is not called.
            Dim activePresentation = _application.TryGetActivePresentation()
            ' Example: already marked shown returns False at once; pending with agenda set up
            ' returns True regardless of the admin option.
            Return _shownOnboardingService.HasToBeShown(Name) AndAlso activePresentation IsNot Nothing AndAlso
                   (activePresentation.IsAgendaSetUp() OrElse Not _optionSystem.IsAdminWithPreviewOrIntegrator)
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(Name)
        End Sub
    End Class
End Namespace
