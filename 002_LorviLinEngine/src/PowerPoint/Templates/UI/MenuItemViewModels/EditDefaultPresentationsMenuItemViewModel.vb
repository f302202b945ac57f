' Inner menu node that groups child menu items under an "edit default presentations" entry. Its
' label, tooltip and icon are fixed, and it is always enabled.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.Description

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class EditDefaultPresentationsMenuItemViewModel
    Implements IInternalNodeMenuItemViewModel

    Public Sub New(items As IEnumerable(Of IMenuItemViewModel))
        ' ToList copies the sequence into a new list once, so a lazy query runs only here and
        ' later changes to the source are not seen.
        _Items = items.ToList
    End Sub

    Public ReadOnly Property Items As List(Of IMenuItemViewModel) Implements IInternalNodeMenuItemViewModel.Items
    Public ReadOnly Property Label As String = Messages.PowerPoint.TemplateManager.EditDefaultPresentations Implements IInternalNodeMenuItemViewModel.Label
    Public ReadOnly Property Tooltip As String = Messages.PowerPoint.TemplateManager.EditTemplateTooltip Implements IInternalNodeMenuItemViewModel.Tooltip
    Public ReadOnly Property IconKey As String = "ModifyIcon" Implements IInternalNodeMenuItemViewModel.IconKey
    Public ReadOnly Property IsEnabled As Boolean = True Implements IInternalNodeMenuItemViewModel.IsEnabled

End Class
End Namespace
