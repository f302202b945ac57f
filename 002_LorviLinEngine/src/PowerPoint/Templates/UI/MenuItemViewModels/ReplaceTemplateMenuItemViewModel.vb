' Menu entry that overwrites a stored template with a presentation passed in at construction. The
' item is enabled only when that presentation reference is not Nothing. Running the command hands
' the template ID and the presentation to the repository. CommandProcessed is raised only when the
' repository reports success. Unlike the other template entries, it closes no window and records
' no stats action.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    ''' <inheritdoc />
    Public Class ReplaceTemplateMenuItemViewModel
        Implements ILeafMenuItemViewModel

        Private ReadOnly _templateRepository As ITemplateRepository
        ''' <summary>
        ''' Captured once at construction. Both IsEnabled and the replace use this reference, not
        ''' whichever presentation is active when the item is clicked.
        ''' </summary>
        Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation
        Private ReadOnly _template As Template

        ''' <inheritdoc />
        Public ReadOnly Property Command As ICommand = New ActionCommand(AddressOf ReplaceTemplate, True, "Template Manager replace template") Implements ILeafMenuItemViewModel.Command
        ''' <inheritdoc />
        Public ReadOnly Property Label As String = Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentation Implements ILeafMenuItemViewModel.Label
        ''' <inheritdoc />
        Public ReadOnly Property Tooltip As String = Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentationTooltip Implements ILeafMenuItemViewModel.Tooltip
        ''' <inheritdoc />
        Public ReadOnly Property IconKey As String = "ReplaceIcon" Implements ILeafMenuItemViewModel.IconKey
        ''' <inheritdoc />
        Public ReadOnly Property IsEnabled As Boolean Implements ILeafMenuItemViewModel.IsEnabled
            Get
                ' Evaluated on each read, but it depends only on the constructor argument, so it
                ' stays the same for the life of the instance.
                Return _activePresentation IsNot Nothing
            End Get
        End Property

        ''' <inheritdoc />
        Public Event CommandProcessed As ILeafMenuItemViewModel.CommandProcessedEventHandler _
            Implements ILeafMenuItemViewModel.CommandProcessed

        Public Sub New(ByVal templateRepository As ITemplateRepository,
                       ByVal activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                       ByVal template As Template)
            _templateRepository = templateRepository
            _activePresentation = activePresentation
            _template = template
        End Sub

        Private Sub ReplaceTemplate()
            ' A False result ends the command silently: no event is raised and nothing is shown to
            ' the user.
            Dim success = _templateRepository.ReplaceTemplateWithPresentation(_template.ID, _activePresentation)
            If success Then
                RaiseEvent CommandProcessed()
            End If
        End Sub
    End Class
End Namespace
