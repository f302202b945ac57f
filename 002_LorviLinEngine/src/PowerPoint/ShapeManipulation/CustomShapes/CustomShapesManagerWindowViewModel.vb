' Backs the window that lists the user's custom shapes. On construction it loads the repository's
' styles into an observable collection, wrapping each one in a CustomShapeViewModel, and exposes
' that collection through a live-sorting collection view. Collection changes hook and unhook each
' item's insert, rename and delete events, so the item commands reach this class, which then calls
' the inserter, the repository and the prompt service. Rename and delete act on personal styles
' for anyone, but on team styles only for admins or integrators.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Public Class CustomShapesManagerWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _shapeStyleRepository As IShapeStyleRepository
        Private ReadOnly _userPromptService As IUserPromptService
        Private ReadOnly _customShapeInserter As ICustomShapeInserter
        ''' <summary>
        ''' This owned list sits behind Children, and items must enter and leave it through Add and
        ''' Remove so that OnCollectionChanged keeps their event handlers in step.
        ''' </summary>
        Private ReadOnly _customShapesViewModels As ObservableCollection(Of CustomShapeViewModel) = New ObservableCollection(Of CustomShapeViewModel)

        Public Sub New(shapeStyleRepository As IShapeStyleRepository, userPromptService As IUserPromptService, customShapeInserter As ICustomShapeInserter)
            _shapeStyleRepository = shapeStyleRepository
            _userPromptService = userPromptService
            _customShapeInserter = customShapeInserter

            ' The handler is subscribed before the initial fill so that the loaded items get their
            ' handlers too.
            AddHandler _customShapesViewModels.CollectionChanged, AddressOf OnCollectionChanged

            PrepareCustomShapesViewModels()

            Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(_customShapesViewModels)
        End Sub

        Public ReadOnly Property Children As ICollectionView

        Public ReadOnly Property HasCustomShapes As Boolean
            Get
                ' Bindings learn of changes only through the explicit notifications in
                ' OnCollectionChanged and PrepareCustomShapesViewModels.
                Return _customShapesViewModels.Count <> 0
            End Get
        End Property

        Private Sub OnCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.Action = NotifyCollectionChangedAction.Add Then
                ' Reads the first new item of the notification and routes its three requests to
                ' this class.
                Dim newCustomShapeViewModel As CustomShapeViewModel = e.NewItems.OfType(Of CustomShapeViewModel).First
                AddHandler newCustomShapeViewModel.CustomShapesAskedToBeInsertedInCurrentSlide, AddressOf InsertCustomShape
                AddHandler newCustomShapeViewModel.CustomShapesAskedToBeRenamed, AddressOf OpenRenameDialog
                AddHandler newCustomShapeViewModel.CustomShapesAskedToBeDeleted, AddressOf Delete

                NotifyPropertiesChanged(NameOf(HasCustomShapes))
            ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
                ' Unhooks the removed item so that a renamed or deleted entry no longer reaches
                ' these handlers and is not kept alive by them.
                Dim newCustomShapeViewModel As CustomShapeViewModel = e.OldItems.OfType(Of CustomShapeViewModel).First
                RemoveHandler newCustomShapeViewModel.CustomShapesAskedToBeInsertedInCurrentSlide, AddressOf InsertCustomShape
                RemoveHandler newCustomShapeViewModel.CustomShapesAskedToBeRenamed, AddressOf OpenRenameDialog
                RemoveHandler newCustomShapeViewModel.CustomShapesAskedToBeDeleted, AddressOf Delete

                NotifyPropertiesChanged(NameOf(HasCustomShapes))
            End If
        End Sub

        Private Sub PrepareCustomShapesViewModels()
            _customShapesViewModels.AddRange(_shapeStyleRepository.GetStyles.Select(Function(s) New CustomShapeViewModel(s)))

            NotifyPropertiesChanged(NameOf(HasCustomShapes))
        End Sub

        Private Sub InsertCustomShape(shapeStyle As IShapeStyle)
            _customShapeInserter.TryInsert(shapeStyle)
        End Sub

        Private Sub OpenRenameDialog(customShapeViewModel As CustomShapeViewModel)
            ' For users who are not admins or integrators, a request to rename a team style does
            ' nothing.
            If Not customShapeViewModel.ShapeStyle.IsTeamStyle OrElse OptionSystem.IsAdminOrIntegrator Then
                ' The input box starts with the current name and checks the entry against the
                ' naming rules that CustomShapeCreator builds from the repository.
                Dim renameDialog = InputBox.CreateFrom(
                    Language.Messages.Instance.CustomShapes.RenameCustomShapeTitle,
                    Language.Messages.Instance.CustomShapes.EnterNewName,
                    CustomShapeCreator.GetRuleSet(_shapeStyleRepository),
                    customShapeViewModel.ShapeStyle.Name
                )
                renameDialog.SaferShowDialogWithOwner()

                Dim newName = renameDialog.Input

                If renameDialog.Canceled Then
                    Return
                End If

                ' The repository returns the renamed style, which gets a fresh view model.
                ' Swapping the old view model for the new one unhooks the old one and lets the
                ' sorted view place the new name.
                Dim newCustomShapeViewModel = New CustomShapeViewModel(_shapeStyleRepository.Rename(customShapeViewModel.ShapeStyle, newName))
                _customShapesViewModels.Remove(customShapeViewModel)
                _customShapesViewModels.Add(newCustomShapeViewModel)

                StatsTracker.TrackSingleAction(LorviLinActions.PPTRenameCustomShape)
            End If
        End Sub

        Private Sub Delete(customShapeViewModel As CustomShapeViewModel)
            ' Deletion follows the same permission rule as renaming.
            If Not customShapeViewModel.ShapeStyle.IsTeamStyle OrElse OptionSystem.IsAdminOrIntegrator Then
                Dim warn As String = String.Format(Language.Messages.Instance.CustomShapes.ConfirmCustomShapeDeletion, customShapeViewModel.Name)
                Dim warningParameters = New Warnings.UserWarningParameters(
                    Language.Messages.Instance.CustomShapes.ConfirmCustomShapeTitleDeletion,
                    warn).WithCustomConfirmButtonText(Language.Messages.Instance.Common.Delete)
                Dim shouldDelete = _userPromptService.Warn(warningParameters)


                ' Any choice other than Cancellation goes on to delete.
                If shouldDelete = Message.UserChoices.Cancellation Then Return

                ' The style is removed from the repository first and from the list second, so if
                ' the repository call throws, the entry stays visible.
                _shapeStyleRepository.Delete(customShapeViewModel.ShapeStyle.Yield())
                _customShapesViewModels.Remove(customShapeViewModel)

                StatsTracker.TrackSingleAction(LorviLinActions.PPTDeleteCustomShape)
            End If
        End Sub
    End Class
End Namespace
