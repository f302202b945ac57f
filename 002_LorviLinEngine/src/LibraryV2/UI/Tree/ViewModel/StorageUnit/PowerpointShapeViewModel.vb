' Tree node for a PowerPoint storage unit that holds shapes, supplying the context-menu label,
' tooltip and admin-only command for adding shapes to it. Running the command calls
' DoAddShapesAsync. That method tracks the action, builds a ShapePresentationEditor from the
' unit's name and parent folder path, and hands it the cached unit. When an item comes back, its
' id and the unit's distant path are recorded so that it can be selected after the action.
Imports System.Windows.Input
Imports Messages = LorviLin.Common.Language.Messages.LibraryV2.UI
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.Shape
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder
Imports LorviLin.Engine.Tools
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit

    Friend Class PowerpointShapeViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.CtxMenuAddShape

        Public Overrides ReadOnly Property AddTooltip As String = Messages.TooltipAddShape

        Public Overrides ReadOnly Property AddCommand As ICommand
            Get
                ' A fresh checklist and command are built on every read of the property, with the
                ' shape-or-text check switched on.
                Dim check As New PowerpointEngineCheckList(True, True)
                check.CheckForShapeOrText = True
                Return New AdminCommand(AddressOf DoAddShapesAsync, "Add shape", UserIsAdmin, check, Nothing)
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit,
                       parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub

        Public Async Function DoAddShapesAsync() As Task
            StatsTracker.TrackSingleAction(LorviLinActions.LibAddShape)
            Dim shapeEditor = New ShapePresentationEditor(CachedStorageUnit.Name, CachedStorageUnit.ParentFolderPath)
            Dim addedItem As IStoredItem = Await shapeEditor.AddAsync(CachedStorageUnit)
            ' Nothing means no shape was added, so no selection is recorded.
            If addedItem IsNot Nothing Then
                LastPublishAction.RecordActionOnItem(addedItem.Id, CachedStorageUnit.DistantPath, True)
            End If
        End Function

    End Class

End Namespace
