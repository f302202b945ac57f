' Base view model for a storage-unit node in the library tree, meaning one file inside a folder
' node, built around its cached storage unit. Visible counts filter the cached items by stored
' type and by the tree's current filter, and they drop to zero while the node is hidden. Deck
' counts add up the sub-items of each visible deck. Single-item insert and the favourites clean-up
' on delete only act when the unit holds exactly one cached item. Rename and move go through a
' FileOrFolderPathEditing built from the node's distant path. Subclasses supply the add label,
' tooltip and command, and can build that command with AddThroughEditorCommand.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language.Messages.LibraryV2.UI
Imports LorviLin.Common.System360
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Excel
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Explorer
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.PathEditing
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit

    Friend MustInherit Class StorageUnitViewModel
        Inherits TreeNodeViewModelBase

        Public MustOverride ReadOnly Property AddCtxMenuHeader As String

        Public MustOverride ReadOnly Property AddTooltip As String

        ''' <summary>
        ''' Adding is enabled exactly when the node is editable, unless a subclass overrides this.
        ''' </summary>
        Public Overridable ReadOnly Property IsAddEnabled As Boolean
            Get
                Return IsEditable
            End Get
        End Property

        Public MustOverride ReadOnly Property AddCommand As ICommand

        ''' <summary>
        ''' The admin command that adds the selection to this unit through the editor it makes, and
        ''' records the added item for selection; the editor returns Nothing when nothing was added.
        ''' </summary>
        Protected Function AddThroughEditorCommand(actionName As String, checklist As IEngineCheckList, createEditor As Func(Of Publish.Edition.IStorageUnitEditor)) As ICommand
            ' createEditor runs on every execution, so each add works with a new editor.
            Return New AdminCommand(Async Function()
                                        Dim addedItem = Await createEditor().AddAsync(CachedStorageUnit)
                                        If addedItem IsNot Nothing Then LastPublishAction.RecordActionOnItem(addedItem.Id, CachedStorageUnit.DistantPath, True)
                                    End Function, actionName, UserIsAdmin, checklist, Nothing)
        End Function

        Public Overridable ReadOnly Property IsAddVisible As Boolean = True

        Public ReadOnly Property CachedStorageUnit As ICachedStorageUnit

        Public ReadOnly Property ShowInExplorerCommand As ICommand
            Get
                Return ExplorerCommandFactory.CreateShowFileCommand(DistantPath)
            End Get
        End Property

        Public ReadOnly Property ShowInCacheCommand As Object
            Get
                ' The cache command opens the unit's local folder, converted to a structured path.
                Dim storedFolder = CachedStorageUnit.LocalFolder.ToStructuredPath()
                Return ExplorerCommandFactory.CreateShowInCacheCommand(True, storedFolder)
            End Get
        End Property

        Public ReadOnly Property InsertSingleItem As ICommand
            Get
                ' Workbook nodes queue Insert on the main-thread dispatcher at background priority
                ' and return without waiting; every other unit type runs Insert through an
                ' EngineActionCommand.
                If TypeOf Me Is WorkbookViewModel Then
                    Return New ActionCommand(Sub()
                                                 Engine.Instance.MainThreadDispatcher.InvokeAsync(AddressOf Insert, System.Windows.Threading.DispatcherPriority.Background).FireAndForget(Nothing)
                                             End Sub, False, "ActionCommand")
                Else
                    Return New EngineActionCommand(AddressOf Insert, "Insert storage unit single item", Nothing)
                End If
            End Get
        End Property

        Private Sub Insert()
            Dim cachedItems = CachedStorageUnit.CachedItems.ToList()
            ' A unit with zero or several cached items inserts nothing.
            If cachedItems.Count <> 1 Then Return

            Dim cachedItem = cachedItems.Single
            Dim inserter As New ItemsInserter(
                New List(Of ICache(Of IStoredItem)) From {cachedItem},
                LorviLinActions.NoTrack)
            inserter.Insert()
        End Sub

        Public Overrides ReadOnly Property VisibleShapeCount As Integer
            Get
                Return GetVisibleItemsCount(Of IStoredShape)()
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleSlideCount As Integer
            Get
                ' Slides are counted as sub-items of the visible slide decks, not as decks: two
                ' visible decks holding 3 and 5 slides give 8.
                Return GetVisibleDeckedItemsCount(Of IStoredSlideDeck)()
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleSheetCount As Integer
            Get
                Return GetVisibleDeckedItemsCount(Of IStoredSheetDeck)()
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleWorkbookCount As Integer
            Get
                Return GetVisibleItemsCount(Of IStoredWorkbook)()
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleDocumentCount As Integer
            Get
                Return GetVisibleItemsCount(Of IStoredDocument)()
            End Get
        End Property

        Public Overrides ReadOnly Property VisibleTextCount As Integer
            Get
                Return GetVisibleItemsCount(Of IStoredRange)()
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsCount As Integer
            Get
                ' Unlike the visible counts, this counts every cached item, ignoring visibility
                ' and the filter.
                Return CachedStorageUnit.CachedItems.Count
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsIds As IEnumerable(Of String)
            Get
                ' Child ids come first, followed by the ids of the unit's own stored items;
                ' Children starts out as an empty list.
                Return Children.SelectMany(Function(child) child.ItemsIds).Concat(
                    CachedStorageUnit.GetStoredItems().Select(Function(s) s.Id))
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit,
                       parent As FolderViewModel)
            ' Only the extension is dropped from the displayed name, so "Deck.pptx" becomes
            ' "Deck".
            Name = IO.Path.GetFileNameWithoutExtension(fileNameWithExtension)
            Me.CachedStorageUnit = cachedStorageUnit
            Me.Parent = parent
            ' The tree and the library root are taken from the parent, so parent must not be
            ' Nothing.
            TreeViewModel = parent.TreeViewModel
            LibraryRoot = parent.LibraryRoot
            Children = New List(Of ITreeNode)()
            ' Without a cached unit, DistantPath stays Nothing.
            DistantPath = If(cachedStorageUnit IsNot Nothing, cachedStorageUnit.DistantPath, Nothing)
        End Sub

        Public Overrides Function IsParentOf(path As StructuredPath) As Boolean
            ' The node counts as parent only of its own exact path; nothing below it is matched.
            Return path.Equals(DistantPath)
        End Function

        Protected Overrides Sub ThrowIfUnreachable()
            LibraryRoot.ThrowIfStorageUnitIsUnreachable(DistantPath)
        End Sub

        Protected Overrides Function GetRenameLorviLinAction() As LorviLinActions
            Return LorviLinActions.LibRenameFile
        End Function

        Protected Overrides Function GetDeleteLorviLinAction() As LorviLinActions
            Return LorviLinActions.LibDeleteFile
        End Function

        Protected Overrides Function CreateFileOrFolderEditing() As FileOrFolderPathEditing
            ' The editing object captures the current name and expansion state, takes its
            ' validator from the path, and wraps the file that the library root resolves for this
            ' path.
            Return New FileOrFolderPathEditing(Name, IsExpanded, DistantPath.GetNameValidator(),
                                               LibraryRoot.GetFile(DistantPath))
        End Function

        Private Function GetVisibleItemsCount(Of T As IStoredItem)() As Integer
            Return GetVisibleItems(Of T)().Count()
        End Function

        Private Function GetVisibleDeckedItemsCount(Of T As IStoredItemDeck(Of IStoredItem))() As Integer
            Dim cachedDecks As IEnumerable(Of ICache(Of T)) = GetVisibleItems(Of T)()
            ' Each deck adds the number of its sub-items, and no visible decks gives a sum of 0.
            Return cachedDecks.Sum(Function(cachedDeck) cachedDeck.StoredItem.SubItems.Count())
        End Function

        Private Function GetVisibleItems(Of T As IStoredItem)() As IEnumerable(Of ICache(Of T))
            ' A hidden node returns an empty list, which makes every visible count 0.
            If Not IsVisible Then Return New List(Of ICache(Of T))()

            Dim cachedItemsWrapped = CachedStorageUnit.CachedItems.OfType(Of ICache(Of T))()
            ' Where is deferred, so the tree's current filter is read when the result is
            ' enumerated, as the count calls do.
            Return cachedItemsWrapped.Where(Function(c) TreeViewModel.CurrentFilter.IsIncluded(c))
        End Function

        Public Overrides Async Function DeleteNodeAndReturnIfAnyUndeletedFolderAsync() As Task(Of Boolean)
            ' The unit is deleted before its favourites entry is removed, and the method returns
            ' False on every path.
            Await LibraryRoot.DeleteStorageUnitsAsync(New StructuredPath() {DistantPath})
            If CachedStorageUnit Is Nothing Then Return False

            Dim cachedItems = CachedStorageUnit.CachedItems.ToList()
            ' Favourites are cleared only when the unit held exactly one cached item.
            If cachedItems.Count <> 1 Then Return False

            Dim cachedItem = cachedItems.Single()
            NinjectHelpers.NinjectKernel.Get(Of IFavoritesRepository)().RemoveFromFavorites(cachedItem)
            Return False
        End Function

    End Class

End Namespace
