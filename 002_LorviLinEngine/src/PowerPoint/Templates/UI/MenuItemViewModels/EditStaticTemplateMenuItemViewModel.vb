' Menu entry that opens a static template for editing, with fixed label, tooltip and icon and
' always enabled. Running the command first invokes the close-window callback. It then gets the
' editor for the held template from the provider and opens its .potx without passing a path. Only
' after that does it record the stats action and raise CommandProcessed.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    ''' <inheritdoc />
    Public Class EditStaticTemplateMenuItemViewModel
        Implements ILeafMenuItemViewModel

        Private ReadOnly _closeWindowAction As Action
        Private ReadOnly _staticTemplateEditorProvider As StaticTemplateEditorProvider
        ''' <summary>
        ''' The template is fixed at construction; each run asks the provider for an editor for this
        ''' same object.
        ''' </summary>
        Private ReadOnly _template As Template

        ''' <inheritdoc />
        Public ReadOnly Property Command As ICommand = New ActionCommand(Sub() EditTemplate(), True, "Template Manager edit static template") Implements ILeafMenuItemViewModel.Command
        ''' <inheritdoc />
        Public ReadOnly Property Label As String = Messages.Instance.Common.Edit Implements ILeafMenuItemViewModel.Label
        ''' <inheritdoc />
        Public ReadOnly Property Tooltip As String = Messages.PowerPoint.TemplateManager.EditTooltip Implements ILeafMenuItemViewModel.Tooltip
        ''' <inheritdoc />
        Public ReadOnly Property IconKey As String = "ModifyIcon" Implements ILeafMenuItemViewModel.IconKey
        ''' <inheritdoc />
        Public ReadOnly Property IsEnabled As Boolean = True Implements ILeafMenuItemViewModel.IsEnabled

        ''' <inheritdoc />
        Public Event CommandProcessed As ILeafMenuItemViewModel.CommandProcessedEventHandler _
            Implements ILeafMenuItemViewModel.CommandProcessed

        Public Sub New(ByVal closeWindowAction As Action,
                       ByVal staticTemplateEditorProvider As StaticTemplateEditorProvider,
                       ByVal template As Template)
            _closeWindowAction = closeWindowAction
            _staticTemplateEditorProvider = staticTemplateEditorProvider
            _template = template
        End Sub

        ''' <summary>
        ''' The window closes before the editor opens. Tracking and the event come only after
        ''' OpenPotx returns, so an exception while opening skips both.
        ''' </summary>
        Private Sub EditTemplate()
            _closeWindowAction.Invoke()
            OpenStaticTemplateForEdition()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTClickEditStaticTemplate)

            RaiseEvent CommandProcessed()
        End Sub

        Private Sub OpenStaticTemplateForEdition()
            Dim editor = GetTemplateEditor()
            ' No path is passed; which file opens comes entirely from the editor obtained for
            ' _template.
            editor.OpenPotx()
        End Sub

        Private Function GetTemplateEditor() As StaticTemplateEditor
            Return _staticTemplateEditorProvider.GetEditor(_template)
        End Function
    End Class
End Namespace
