' Decides whether a new template may be created from the active presentation by building a
' RequirementsSequence of five checks. Each check is paired with a callback that shows an error
' window. The checks cover an open presentation, at least one slide, fewer than 20 existing
' templates, a set-up agenda and intact footers. The last two callbacks offer a fix: their action
' first runs the caller's closeWindowAction and then opens the agenda wizard or the footers tab of
' the presentation options.
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AgendaWizard
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error

Namespace PowerPoint.Templates.UI
Public Class TemplateRequirementsHelper

    Private ReadOnly _templateRepository As ITemplateRepository
    Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    Private ReadOnly _agendaWizardService As IAgendaWizardService

    ''' <summary>
    ''' Stores the repository, the presentation captured at construction and the agenda service. The
    ''' presentation may be Nothing, which CheckActivePresentation reports.
    ''' </summary>
    Sub New(templateRepository As ITemplateRepository,
            activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
            agendaWizardService As IAgendaWizardService)


        _templateRepository = templateRepository
        _activePresentation = activePresentation
        _agendaWizardService = agendaWizardService
    End Sub

    Public Function GetTemplateCreationRequirements(closeWindowAction As Action) As RequirementsSequence

        ' Order matters here: CheckPresentationNotEmpty dereferences _activePresentation without a
        ' guard, so it depends on CheckActivePresentation coming first.
        Dim requirements As New RequirementsSequence(
            New Requirement(AddressOf CheckActivePresentation, AddressOf NoActivePresentationCallback),
            New Requirement(AddressOf CheckPresentationNotEmpty, AddressOf NoSlidesInPresentationCallback),
            New Requirement(AddressOf CheckTemplatesCountBelowLimit, AddressOf TooManyTemplatesCallback),
            New Requirement(AddressOf CheckAgendaSetUp, Sub() AgendaNotSetUpCallback(closeWindowAction)),
            New Requirement(AddressOf CheckFooterScripts, Sub() BrokenFooterScriptsCallback(closeWindowAction)))

        Return requirements
    End Function

#Region " Requirements "

    Public Function CheckTemplatesCountBelowLimit() As Boolean
        Dim configuredTemplatesCount As Integer = _templateRepository.GetTemplatesCount()
        Dim maxTemplatesCount = 20

        ' The count must be strictly below 20: with 19 templates creation passes, and with 20 it
        ' fails.
        Dim assertTrue = configuredTemplatesCount < maxTemplatesCount

        Return assertTrue
    End Function

    Public Shared Sub TooManyTemplatesCallback()
        Dim errorWindow As New ErrorWindow(Language.Messages.PowerPoint.TemplateManager.CouldNotCreateTemplate,
                                           Language.Messages.PowerPoint.TemplateManager.TooManyTemplatesError)
        errorWindow.SaferShowDialogWithOwner()
    End Sub

    Private Function CheckActivePresentation() As Boolean
        Return _activePresentation IsNot Nothing
    End Function

    Private Shared Sub NoActivePresentationCallback()
        Dim errorWindow As New ErrorWindow(Language.Messages.PowerPoint.TemplateManager.CouldNotCreateTemplate,
                                           Language.Messages.PowerPoint.TemplateManager.NoActivePresentationError)
        errorWindow.SaferShowDialogWithOwner()
    End Sub

    Private Function CheckPresentationNotEmpty() As Boolean
        Return _activePresentation.HasSlides()
    End Function

    Private Shared Sub NoSlidesInPresentationCallback()
        Dim errorWindow As New ErrorWindow(Language.Messages.PowerPoint.TemplateManager.CouldNotCreateTemplate,
                                           Language.Messages.PowerPoint.EmptyPresentation)
        errorWindow.SaferShowDialogWithOwner()
    End Sub

    Private Function CheckAgendaSetUp() As Boolean
        Return _activePresentation?.IsAgendaSetUp()
    End Function

    Private Sub AgendaNotSetUpCallback(closeWindowAction As Action)
        ' The lambda captures closeWindowAction, so the caller's window closes only if the user
        ' triggers the action, and it closes before the agenda wizard opens.
        Dim actualizeAction As Action = Sub()
                                            closeWindowAction.Invoke()
                                            _agendaWizardService.OpenAgendaWizard()
                                        End Sub
        Dim errorWindow As New ErrorWindow(New ErrorWithActionViewModel(Language.Messages.PowerPoint.TemplateManager.SetUpAgenda,
                                                                        Language.Messages.PowerPoint.TemplateManager.PleaseSetUpAgenda,
                                                                        actualizeAction,
                                                                        Language.Messages.PowerPoint.TemplateManager.SetUpAgenda))
        errorWindow.SaferShowDialogWithOwner()
    End Sub

    Private Shared Function CheckFooterScripts() As Boolean
        ' Unlike the other checks, this reads PowerPoint's current active presentation rather than
        ' the one given to the constructor, and it fails when none is active.
        Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation = Engine.PowerPoint.Application.TryGetActivePresentation()
        If presentation Is Nothing Then
            Return False
        End If

        Dim controller As TocController = TocControllerProvider.GetActiveController(presentation)
        ' Footers are judged against the controller's Toc, and the requirement passes only when
        ' they are not reported broken.
        Dim footersAreBroken As Boolean = controller.CurrentFooterWrapper.FootersAreBroken(controller.Toc)
        Return Not footersAreBroken
    End Function

    Private Sub BrokenFooterScriptsCallback(closeWindowAction As Action)
        ' As in the agenda case, the caller's window closes before the footers tab of the
        ' presentation options is shown.
        Dim repairAction As Action = Sub()
                                         closeWindowAction.Invoke()
                                         FooterRepairHelper.ShowPresentationOptionsFootersTab()
                                     End Sub
        Dim errorWindow As New ErrorWindow(New ErrorWithActionViewModel(Language.Messages.PowerPoint.Toc.Footers.FooterError,
                                                                        Language.Messages.PowerPoint.TemplateManager.PleaseRepairFooters,
                                                                        repairAction,
                                                                        Language.Messages.PowerPoint.Toc.Footers.Repair))
        errorWindow.SaferShowDialogWithOwner()
    End Sub

#End Region

End Class
End Namespace
