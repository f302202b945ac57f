' A single menu entry that restores one template through the template repository, using the
' template's ID. When its command runs it restores the template, records the restore as a tracked
' action, and then raises CommandProcessed. The label, tooltip and icon are fixed, and the caller
' decides at construction whether the entry is enabled.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Menu
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class RestoreTemplateMenuItemViewModel
    Implements ILeafMenuItemViewModel


    Private ReadOnly _templateRepository As ITemplateRepository, _
                     _template As Template

    Public Sub New(templateRepository As ITemplateRepository, isEnabled As Boolean, template As Template)
        _templateRepository = templateRepository
        Me.IsEnabled = isEnabled
        _template = template
    End Sub

    ''' <summary>
    ''' The command is created during property initialisation, before the constructor body runs.
    ''' This works because RestoreTemplate reads _template only when invoked, and by then the
    ''' constructor has set it.
    ''' </summary>
    Public ReadOnly Property Command As ICommand = New ActionCommand(AddressOf RestoreTemplate, True, "Template Manager restore template") Implements ILeafMenuItemViewModel.Command

    Private Sub RestoreTemplate()
        ' The repository call comes first, so if it throws, neither the stat nor CommandProcessed
        ' is produced.
        _templateRepository.RestoreTemplate(_template.ID)
        StatsTracker.TrackSingleAction(LorviLinActions.PPTSingleTemplateRestored)
        RaiseEvent CommandProcessed()
    End Sub

    Public ReadOnly Property Label As String = Messages.PowerPoint.TemplateManager.RestoreLastVersion Implements IMenuItemViewModel.Label

    Public ReadOnly Property Tooltip As String = Messages.PowerPoint.TemplateManager.RestoreLastPublishedVersion Implements IMenuItemViewModel.Tooltip

    Public ReadOnly Property IconKey As String = "RefreshIcon" Implements IMenuItemViewModel.IconKey

    Public ReadOnly Property IsEnabled As Boolean Implements IMenuItemViewModel.IsEnabled

    Public Event CommandProcessed() Implements ILeafMenuItemViewModel.CommandProcessed
End Class
End Namespace
