' Decides whether the footnote insertion onboarding is due: the shown-onboarding service must
' still report it pending, a presentation must be open, and either its agenda is set up or the
' user is not an admin with preview or integrator. MarkAsShown records it under the same name.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Onboarding.Infra
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.PowerPoint.Footnotes
    Public Class FootnoteInsertionOnBoarding
        Implements IOnboarding

        ''' <summary>
        ''' Key passed to the service for both query and record; the attribute tags it as serialized
        ''' in SystemState.
        ''' </summary>
        <SerializedIn("SystemState", Method.SystemState, "")>
        Private Const Name As String = "Footnote Insertion"

        Private ReadOnly _shownOnboardingService As IShownOnboardingService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _optionSystem As IOptionSystem

        Public Sub New(shownOnboardingService As IShownOnboardingService, application As Microsoft.Office.Interop.PowerPoint.Application, optionSystem As IOptionSystem)
            _shownOnboardingService = shownOnboardingService
            _application = application
            _optionSystem = optionSystem
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' The result is tested against Nothing, so having no open presentation gives False
            ' before IsAgendaSetUp is ever called.
            Dim activePresentation = _application.TryGetActivePresentation()
            ' Example: pending, open presentation, agenda not set up gives True for a user without
            ' the admin preview or integrator option and False for one with it.
            Return _shownOnboardingService.HasToBeShown(Name) AndAlso activePresentation IsNot Nothing AndAlso
                   (activePresentation.IsAgendaSetUp() OrElse Not _optionSystem.IsAdminWithPreviewOrIntegrator)
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(Name)
        End Sub
    End Class
End Namespace
