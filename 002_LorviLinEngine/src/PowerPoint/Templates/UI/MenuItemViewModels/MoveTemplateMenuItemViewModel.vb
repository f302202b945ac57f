' Menu entry that moves a template to another library location through a dialog. Running the
' command builds a new MoveTemplateViewModel from the template, repository and library roots
' helper, and shows a MoveTemplateWindow bound to it without an owner. When the call returns, the
' view model's MoveSuccessful flag decides the rest. Only a successful move is tracked and raises
' CommandProcessed, so a cancelled or failed move leaves no trace here.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    ''' <inheritdoc />
    Public Class MoveTemplateMenuItemViewModel
        Implements ILeafMenuItemViewModel
        Private ReadOnly _templateRepository As ITemplateRepository
        Private ReadOnly _template As Template
        ''' <summary>
        ''' Not used by this class itself; it is only handed on to the dialog's view model.
        ''' </summary>
        Private ReadOnly _libraryRootsController As TemplateLibraryRootsHelper

        ''' <inheritdoc />
        Public ReadOnly Property Command As ICommand =
            New ActionCommand(AddressOf MoveToOtherLocation, True, "Template Manager move template") Implements ILeafMenuItemViewModel.Command

        ''' <inheritdoc />
        Public ReadOnly Property Label As String = Messages.PowerPoint.TemplateManager.MoveToOtherLocation Implements ILeafMenuItemViewModel.Label

        ''' <inheritdoc />
        Public ReadOnly Property Tooltip As String = Nothing Implements ILeafMenuItemViewModel.Tooltip
        ''' <inheritdoc />
        Public ReadOnly Property IconKey As String = "RightArrowIcon" Implements ILeafMenuItemViewModel.IconKey
        ''' <inheritdoc />
        Public ReadOnly Property IsEnabled As Boolean = True Implements ILeafMenuItemViewModel.IsEnabled

        Public Sub New(ByVal templateRepository As ITemplateRepository,
                       ByVal template As Template,
                       ByVal libraryRootsController As TemplateLibraryRootsHelper)
            _templateRepository = templateRepository
            _template = template
            _libraryRootsController = libraryRootsController
        End Sub

        ''' <inheritdoc />
        Public Event CommandProcessed As ILeafMenuItemViewModel.CommandProcessedEventHandler _
            Implements ILeafMenuItemViewModel.CommandProcessed

        Private Sub MoveToOtherLocation()
            ' A new view model is built on each run, so no dialog state or MoveSuccessful value
            ' carries over from an earlier attempt.
            Dim vm = New MoveTemplateViewModel(_template, _templateRepository, _libraryRootsController)
            Dim window = New MoveTemplateWindow(vm)
            ' Nothing is passed as owner. MoveSuccessful is read only after this call returns.
            window.SaferShowDialogWithOwner(Nothing)
            ' Cancelling or failing the move returns before tracking, so listeners never refresh
            ' for a move that did not happen.
            If Not vm.MoveSuccessful Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTMoveTemplate)
            RaiseEvent CommandProcessed()
        End Sub
    End Class
End Namespace
