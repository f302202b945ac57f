' Menu entry that opens a dynamic template's JSON configuration file for editing. Running the
' command first records the usage stat. It then resolves the template's folder from its ID and
' gets an editor for the template from the provider. The folder is handed to that editor, and
' CommandProcessed is raised at the end. The entry is always enabled and has no tooltip.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class EditConfigurationJsonTemplateMenuItemViewModel
    Implements ILeafMenuItemViewModel

    Public ReadOnly Property Command As ICommand Implements ILeafMenuItemViewModel.Command
    Public ReadOnly Property Label As String Implements ILeafMenuItemViewModel.Label
    Public ReadOnly Property Tooltip As String Implements ILeafMenuItemViewModel.Tooltip
    Public ReadOnly Property IconKey As String Implements ILeafMenuItemViewModel.IconKey
    Public ReadOnly Property IsEnabled As Boolean Implements ILeafMenuItemViewModel.IsEnabled
    Public Event CommandProcessed() Implements ILeafMenuItemViewModel.CommandProcessed

    Private ReadOnly _dynamicTemplateEditorProvider As DynamicTemplateEditorProvider
    Private ReadOnly _template As Template

    Public Sub New(dynamicTemplateEditorProvider As DynamicTemplateEditorProvider, template As Template)
        _Command = New ActionCommand(AddressOf EditConfigurationFile, True, "Template Manager edit configuration JSON")
        _Label = Messages.PowerPoint.TemplateManager.EditJsonConfiguration
        _Tooltip = Nothing
        _IconKey = "JsonIcon"
        ' Fixed at construction, so no condition is ever checked before the entry can be used.
        _IsEnabled = True
        _dynamicTemplateEditorProvider = dynamicTemplateEditorProvider
        _template = template
    End Sub

    Private Sub EditConfigurationFile()
        ' Tracked before any work, so the action is counted even if resolving the folder or the
        ' editor throws.
        StatsTracker.TrackSingleAction(LorviLinActions.PPTEditJSONDynTemplate)
        Dim templateFolder = DynamicTemplateEditionHelper.GetTemplateFolder(_template.ID)
        Dim templateEditor As DynamicTemplateEditor = _dynamicTemplateEditorProvider.GetEditor(_template)
        templateEditor.EditTemplateConfigurationFile(templateFolder)
        ' Raised only if the editor call returns without throwing.
        RaiseEvent CommandProcessed()
    End Sub
End Class
End Namespace
