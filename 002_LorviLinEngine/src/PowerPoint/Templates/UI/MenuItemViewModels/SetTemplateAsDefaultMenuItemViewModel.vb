' A single menu entry that makes one template the default through an IWithDefaultItem repository,
' keyed by the template's ID. Running the command tracks the action, calls SetAsDefault, then
' raises CommandProcessed. It has no tooltip, and its enabled state is fixed by the caller at
' construction.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Menu
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class SetTemplateAsDefaultMenuItemViewModel
    Implements ILeafMenuItemViewModel

    Private ReadOnly _templateRepository As IWithDefaultItem, _
                     _template As Template

    Public Sub New(templateRepository As IWithDefaultItem, isEnabled As Boolean, template As Template)
        _templateRepository = templateRepository
        Me.IsEnabled = isEnabled
        _template = template
    End Sub

    Public ReadOnly Property Command As ICommand = New ActionCommand(AddressOf SetTemplateAsDefault, True, "Template Manager set template as default") Implements ILeafMenuItemViewModel.Command

    Private Sub SetTemplateAsDefault()
        ' Tracking comes before the repository call here, so the stat is recorded even if
        ' SetAsDefault throws; in that case CommandProcessed is not raised.
        StatsTracker.TrackSingleAction(LorviLinActions.PPTSetDefaultTemplate)
        _templateRepository.SetAsDefault(_template.ID)
        RaiseEvent CommandProcessed()
    End Sub

    Public ReadOnly Property Label As String = Messages.PowerPoint.TemplateManager.SetAsDefault Implements IMenuItemViewModel.Label
    Public ReadOnly Property Tooltip As String = Nothing Implements IMenuItemViewModel.Tooltip
    Public ReadOnly Property IconKey As String = "FavoriteIcon" Implements IMenuItemViewModel.IconKey
    Public ReadOnly Property IsEnabled As Boolean Implements IMenuItemViewModel.IsEnabled

    Public Event CommandProcessed() Implements ILeafMenuItemViewModel.CommandProcessed

End Class
End Namespace
