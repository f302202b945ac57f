' Menu entry that removes one template from a repository, but only after the user accepts a
' warning prompt. The command runs DeleteTemplate, which asks ConfirmDeletion first. Only on
' confirmation does it delete the template by its ID and raise CommandProcessed. Enablement is not
' stored; it is asked of a caller-supplied predicate each time IsEnabled is read.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class DeleteTemplateMenuItemViewModel
    Implements ILeafMenuItemViewModel

    Public ReadOnly Property Command As ICommand Implements ILeafMenuItemViewModel.Command
    Public ReadOnly Property Label As String Implements ILeafMenuItemViewModel.Label
    Public ReadOnly Property Tooltip As String Implements ILeafMenuItemViewModel.Tooltip
    Public ReadOnly Property IconKey As String Implements ILeafMenuItemViewModel.IconKey
    Public ReadOnly Property IsEnabled As Boolean Implements ILeafMenuItemViewModel.IsEnabled
        Get
            ' The predicate is invoked on every read and never cached, so enablement follows
            ' whatever state the predicate looks at.
            Return _canDeleteFunction.Invoke()
        End Get
    End Property

    Public Event CommandProcessed() Implements ILeafMenuItemViewModel.CommandProcessed

    Private ReadOnly _templateRepository As ITemplateRepository

    Private ReadOnly _canDeleteFunction As Func(Of Boolean)
    Private ReadOnly _userPromptService As IUserPromptService
    Private ReadOnly _template As Template

    Public Sub New(templateRepository As ITemplateRepository, canDeleteFunction As Func(Of Boolean), userPromptService As IUserPromptService, template As Template)
        _Command = New ActionCommand(Sub()
                                         DeleteTemplate()
                                         ' Runs after DeleteTemplate returns, so the action is
                                         ' tracked even when the user cancels the confirmation.
                                         StatsTracker.TrackSingleAction(LorviLinActions.PPTDeleteTemplate)
                                     End Sub, True, "Template Manager delete template")
        _Label = Messages.Instance.Common.Delete
        _Tooltip = Messages.PowerPoint.TemplateManager.DeleteTooltip
        _IconKey = "DeleteIcon"
        _templateRepository = templateRepository
        _canDeleteFunction = canDeleteFunction
        _userPromptService = userPromptService
        _template = template
    End Sub

    Private Sub DeleteTemplate()
        If Not ConfirmDeletion() Then
            Return
        End If
        _templateRepository.Delete(_template.ID)
        ' Reached only after a confirmed delete; a refusal returns earlier, so listeners are not
        ' notified.
        RaiseEvent CommandProcessed()
    End Sub

    Private Function ConfirmDeletion() As Boolean
        ' The template's short name fills the placeholder of the localized details text.
        Dim confirmationMessage As String = String.Format(Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionDetails, _template.ShortName)
        ' The confirm button gets the common Ok text, and Cancel is made the default button of the
        ' warning.
        Dim deletionConfirmationParameters As UserWarningParameters = New UserWarningParameters(Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionWindowTitle, confirmationMessage).WithCustomConfirmButtonText(Messages.Common2.Ok).WithCancelAsDefaultButton(True)
        Dim userConfirmationToDeletion = _userPromptService.Warn(deletionConfirmationParameters)
        ' Any choice other than Confirmation counts as a refusal and blocks the delete.
        Return userConfirmationToDeletion = UserChoices.Confirmation
    End Function

End Class
End Namespace
