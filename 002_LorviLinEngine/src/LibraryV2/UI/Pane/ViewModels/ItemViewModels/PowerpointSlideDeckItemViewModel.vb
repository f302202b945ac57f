' A library-pane view model for one stored slide deck. It exposes commands that insert the whole
' deck, a chosen subset of its slides, the deck as a new presentation, or the deck resized into
' the active presentation, along with commands to suggest and edit. Per-slide thumbnails, link
' state and lock state all come from resolving a slide's linked stored-item id through a lazily
' built linked-slides cache that accepts only single-slide decks. The new-presentation and resize
' paths first open the cached deck as a temporary presentation and run an inserter over it; the
' resize path then migrates those slides into the active presentation and closes the temporary
' one. Changes to the slide selection and to the suggestions library's state are turned into
' property notifications so bound labels and flags stay current.
Imports System.ComponentModel
Imports System.Windows.Input
Imports ExcelNumberFormat
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking
Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels

Public Class PowerpointSlideDeckItemViewModel
    Inherits DeckItemViewModel

    ''' <summary>
    ''' The cached deck every member reads from: it supplies the stored item, the storage unit's
    ''' distant path and the cache folder.
    ''' </summary>
    Private ReadOnly _cachedItem As ICache(Of IStoredSlideDeck)
    Private ReadOnly _suggestionsLibrary As ISuggestionsLibrary
    ''' <summary>
    ''' Lazy, so the linked-slides cache is only built when a link lookup first happens; the short
    ''' constructor supplies LinkedSlidesCacheHelper.Build as the factory.
    ''' </summary>
    Private ReadOnly _linkedSlidesCacheHelper As Lazy(Of LinkedSlidesCacheHelper)
    ''' <summary>
    ''' Extra stat handed to every inserter; when the short constructor passes Nothing, it takes the
    ''' enum's default value.
    ''' </summary>
    Private ReadOnly _userInsertItemExtraStat As LorviLinActions
    ''' <summary>
    ''' Built on the first read of SuggestionsCount, not at construction.
    ''' </summary>
    Private ReadOnly _suggestionsCacheHelper As New Lazy(Of SuggestionsCacheHelper)(AddressOf SuggestionsCacheHelper.Build)

    Protected Overrides ReadOnly Property TypeName As String = "slide deck"
    Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameSlideDeck
    Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteSlideDeck
    Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.EditSlideDeck

    Private ReadOnly Property LinkedSlidesCacheHelper As LinkedSlidesCacheHelper
        Get
            Return _linkedSlidesCacheHelper.Value
        End Get
    End Property

    Private ReadOnly Property SuggestionsCacheHelper As SuggestionsCacheHelper
        Get
            Return _suggestionsCacheHelper.Value
        End Get
    End Property

    ''' <summary>
    ''' The same checks guard editing and publishing suggestions: an empty presentation is
    ''' refused, and a slide must be selected.
    ''' </summary>
    Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New PowerpointEngineCheckList(True, False) With
        {
            .CheckForNonEmptyPresentation = True,
            .CheckForSlideSelected = True
        }

    Public Overrides ReadOnly Property InsertCommand As ICommand
        Get
            ' The command parameter is converted with CBool; when it is True, the popup displayer
            ' skips its next fixing attempt before the whole cached deck is inserted. PrecededBy
            ' closes the popup and context menu before the body runs.
            Return New EngineActionCommand(
                Sub(forbidNextPopupFixing)
                    If CBool(forbidNextPopupFixing) Then AttachedPopupWindowDisplayer.ForbidNextFixingAttempt()
                    Dim inserter = New SlidesInserter(_cachedItem, _userInsertItemExtraStat)
                    inserter.Insert()
                End Sub,
                $"Insert {GetStoredItemFullNameAndId()}", Nothing, False).PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property

    Public ReadOnly Property InsertPartialCommand As ICommand
        Get
            Return New EngineActionCommand(
                Sub()
                    Log.Info($"Inserting slide(s) {String.Join(",", SelectedSubItemIndexes)} from {GetStoredItemFullNameAndId()}")
                    ' The selected indexes are copied into a new cached deck, so the inserter sees
                    ' only those slides rather than the full item.
                    Dim sourcePresentation = _cachedItem.SelectSlidesAsNewCachedSlideDeck(SelectedSubItemIndexes.ToArray)
                    Dim inserter = New SlidesInserter(sourcePresentation, _userInsertItemExtraStat)
                    inserter.Insert()
                    StatsTracker.TrackSingleAction(LorviLinActions.PPT_LibInsertSlideFromDeck)
                End Sub,
                $"Partially insert {GetStoredItemFullNameAndId()}", Nothing, False).PrecededBy(AddressOf CloseContextMenu)
        End Get
    End Property

    Public Overrides ReadOnly Property InsertIntoNewPresCommand As ICommand
        Get
            Return New EngineAsyncActionOnMainThreadCommand(AddressOf InsertIntoNewPresentationAsync, $"Insert into a new presentation {GetStoredItemFullNameAndId()}").PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property

    Public Overrides ReadOnly Property InsertAndResizeSlidesCommand As ICommand
        Get
            ' Offered only in preview mode and when Office's major version is not v2010; otherwise
            ' the command is Nothing, so the binding has no action.
            Return If(
                SystemState.Instance.IsPreviewMode AndAlso OfficeVersionHelper.GetMajorVersionNumber <> OfficeVersions.v2010,
                New EngineAsyncActionOnMainThreadCommand(AddressOf InsertAndFitAsync, $"Insert into a new presentation {GetStoredItemFullNameAndId()}").PrecededBy(AddressOf ClosePopupAndContextMenu),
                Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Set once in the constructor; it stays Nothing for decks holding exactly one slide.
    ''' </summary>
    Public Overrides ReadOnly Property ChooseSlidesToInsertCommand As ICommand

    Public Overrides ReadOnly Property SuggestCommand As ICommand
        Get
            Return New ActionCommand(AddressOf Suggest, True, $"Suggest new presentation for {GetStoredItemFullNameAndId()}").PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property

    ''' <summary>
    ''' Shows a modal message dialog, and cancelling stops here. Otherwise publishing runs through
    ''' the engine under EditChecks, and FireAndForget lets Suggest return before publishing
    ''' finishes.
    ''' </summary>
    Private Sub Suggest()
        CloseContextMenu()
        Dim suggestionViewModel = New SuggestionMessageViewModel(_cachedItem.StoredItem.Name)
        Dim suggestionMessageWindow As New SuggestionMessageWindow(suggestionViewModel)
        suggestionMessageWindow.SaferShowDialogWithOwner(Nothing)
        If suggestionViewModel.Canceled Then Exit Sub

        Engine.Instance.InvokeWithEngineAsync(
            Async Function()
                Await PublishSuggestionAsync(SuggestionsLibrary.Build.Path.ToStructuredPath, suggestionViewModel.Message)
            End Function, EditChecks, Nothing, $"Publish suggestion for slide deck {GetStoredItemFullNameAndId()}").FireAndForget(Nothing)
    End Sub

    ''' <summary>
    ''' Linked decks get a LinkedSlideTagger, while others get a plain SlideTagger. The publisher
    ''' takes the slides currently selected in PowerPoint. An empty message is still published; only
    ''' a non-empty one is counted in stats.
    ''' </summary>
    Friend Async Function PublishSuggestionAsync(suggestionsLibraryPath As StructuredPath, message As String) As Task
        Log.Info($"Publishing suggestion for slide deck {GetStoredItemFullNameAndId()}")
        Dim isLinkedDeck = _cachedItem.StoredItem.IsLinkedDeck
        Dim tagger As SlideTagger = If(isLinkedDeck, New LinkedSlideTagger(), New SlideTagger())
        Dim publisher = PowerPointSuggestionPublisher.FromSelectedSlides(suggestionsLibraryPath, _cachedItem.StoredItem, tagger, New SubsectionMarkersHandler(), message, NinjectKernel.Get(Of IToasterDisplayer))
        Await publisher.PublishAsync()
        If Not String.IsNullOrEmpty(message) Then
            StatsTracker.TrackSingleAction(LorviLinActions.LibNonEmptyMessageSuggestion)
        End If
    End Function

    ''' <summary>
    ''' Example: distant path "A\B", name "Deck" and id 7 give "A\B\Deck (id 7)". Used in log lines
    ''' and command descriptions.
    ''' </summary>
    Private Function GetStoredItemFullNameAndId() As String
        Dim storedItemName = _cachedItem.StoredItem.Name
        Return $"{_cachedItem.CachedStorageUnit.DistantPath}\{storedItemName} (id {_cachedItem.StoredItem.Id})"
    End Function

    ''' <summary>
    ''' True when at least one slide resolves to a cached single-slide deck and no slide carries
    ''' link information that fails to resolve.
    ''' </summary>
    Public Overrides ReadOnly Property IsDeckLinkedWithoutBrokenLinks As Boolean
        Get
            Return IsDeckLinked AndAlso Not IsDeckLinkBroken
        End Get
    End Property

    Public ReadOnly Property IsDeckLinked As Boolean
        Get
            Return _cachedItem.StoredItem.SubItems.Any(AddressOf IsItemLinked)
        End Get
    End Property

    ''' <summary>
    ''' A link counts as broken when a slide has LinkedSlideInformation but the lookup returns
    ''' Nothing, which includes a linked deck that exists but holds more than one slide.
    ''' </summary>
    Public Overrides ReadOnly Property IsDeckLinkBroken As Boolean
        Get
            Return _cachedItem.StoredItem.SubItems.Any(AddressOf IsLinkBroken)
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the current index is invalid, the slide has no link, or the link does not
    ''' resolve.
    ''' </summary>
    Public ReadOnly Property CurrentItemLinkedSlide As LinkedSlideInformation
        Get
            Dim currentSubItem = GetSubItemOrNothing(CurrentSubItemIndex)
            Dim linkedDeck = GetLinkedItemInCache(GetLinkedStoredItemId(currentSubItem))
            Return If(linkedDeck Is Nothing, Nothing, New LinkedSlideInformation(linkedDeck))
        End Get
    End Property

    Public ReadOnly Property HasLockedItems As Boolean
        Get
            ' Each stored slide is passed to IsItemLocked directly, so sub items are expected to
            ' be non-null here.
            Return _cachedItem.StoredItem.SubItems.Any(Function(storedSlide) IsItemLocked(storedSlide))
        End Get
    End Property

    Public ReadOnly Property CanSuggest As Boolean
        Get
            ' False whenever no suggestions library was supplied, as with the short constructor.
            Return _suggestionsLibrary IsNot Nothing AndAlso _suggestionsLibrary.CanSuggest
        End Get
    End Property

    Public Overrides ReadOnly Property SuggestionsCount As Integer
        Get
            Return SuggestionsCacheHelper.CountSuggestions(_cachedItem.StoredItem.Id)
        End Get
    End Property

    ''' <summary>
    ''' Short form: no suggestions library, the default linked-slides cache factory and a default
    ''' extra stat.
    ''' </summary>
    Public Sub New(item As ICache(Of IStoredSlideDeck), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        Me.New(item, Nothing, New Lazy(Of LinkedSlidesCacheHelper)(AddressOf LinkedSlidesCacheHelper.Build), attachedPopupWindowDisplayer, Nothing)
    End Sub

    Public Sub New(item As ICache(Of IStoredSlideDeck), suggestionsLibrary As ISuggestionsLibrary, linkedSlidesCacheHelper As Lazy(Of LinkedSlidesCacheHelper), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer, userInsertItemExtraStat As LorviLinActions)
        MyBase.New(item, attachedPopupWindowDisplayer)
        _cachedItem = item
        _suggestionsLibrary = suggestionsLibrary
        ' Re-raises CanSuggest whenever the library reports a refresh, so bound controls re-read
        ' it.
        If _suggestionsLibrary IsNot Nothing Then AddHandler _suggestionsLibrary.CanSuggestRefreshed, AddressOf OnCanSuggestRefreshed
        _linkedSlidesCacheHelper = linkedSlidesCacheHelper
        _userInsertItemExtraStat = userInsertItemExtraStat
        ' The choose-slides command exists only when the slide count is not exactly one.
        ChooseSlidesToInsertCommand = If(_cachedItem.StoredItem.SubItems.Length = 1, Nothing, New ActionCommand(AddressOf ChooseSlidesToInsert, True, "Choose slides to insert"))
        ' Listens to this instance's own PropertyChanged to keep InsertSlidesLabel in step with
        ' the selection.
        AddHandler PropertyChanged, AddressOf OnSelectionChangedRefreshLabels
    End Sub

    Private Sub OnSelectionChangedRefreshLabels(sender As Object, e As PropertyChangedEventArgs)
        ' Only a change to SelectedSubItemIndexes affects the label; every other property name is
        ' ignored.
        If e.PropertyName <> "SelectedSubItemIndexes" Then Exit Sub
        NotifyPropertyChanged(NameOf(InsertSlidesLabel))
    End Sub

    Private Sub OnCanSuggestRefreshed(sender As Object, e As EventArgs)
        NotifyPropertyChanged(NameOf(CanSuggest))
    End Sub

    Private Sub ChooseSlidesToInsert()
        AttachedPopupWindowDisplayer.ShowFixedPopup(Me)
        CloseContextMenu()
    End Sub

    ''' <summary>
    ''' Slides are always copied with SlideCopierNoToc, and font conversion is appended after that
    ''' only when the user setting enables it. The factory's ConvertFont is set False, so font
    ''' handling comes solely from that optional operation.
    ''' </summary>
    Private Shared Sub MigrateSlidesToDestination(temporarySourcePresentation As Presentation, targetPresentation As Presentation)
        Dim slidesToInsert = temporarySourcePresentation.Slides.ToList
        Dim converter = New SlideConverter(New MigrationOperationFactory(New ParagraphStyleConversionFactory(), New ClosestLayoutFinder()), False)
        converter.MigrationOperationFactory.ConvertFont = False
        Dim operations = New List(Of OperationType) From {OperationType.SlideCopierNoToc}
        If UserSettings.Instance.SlideConverterOptions.ConvertFont Then operations.Add(OperationType.FontConverter)
        converter.Migrate(slidesToInsert, targetPresentation, New MigrationOperationSequence(operations))
    End Sub

    ''' <summary>
    ''' Using disposes the wrapper once the presentation is opened; the returned presentation is
    ''' owned by the caller.
    ''' </summary>
    Private Function OpenCachedPresentationAsNew(withWindow As Boolean) As Presentation
        Using storagePresentationWrapper = CachedStoragePresentationWrapper.Build(_cachedItem.GetCacheFolder)
            Return storagePresentationWrapper.OpenAsNew(withWindow)
        End Using
    End Function

    ''' <summary>
    ''' Shows the drop overlay over the presentation active at call time.
    ''' </summary>
    Public Overrides Function CreateDropZone() As RectangleDropOverlay
        Dim overlay As RectangleDropOverlay = New RectangleDropOverlay()
        overlay.Show(Engine.PowerPoint.Application.ActivePresentation)
        Return overlay
    End Function

    Public Overrides Function CreateEditor() As IStorageUnitEditor
        Dim editedCachedStorageUnit = CachedItem.CachedStorageUnit
        Return New LibraryV2.Publish.PowerPointPublisher.SlideDeck.SlideDeckPresentationEditor(editedCachedStorageUnit.Name, editedCachedStorageUnit.ParentFolderPath, New SubsectionMarkersHandler())
    End Function

    ''' <summary>
    ''' For an invalid index the sub item is Nothing: IsItemLinked and IsLinkBroken then return
    ''' False, and the lock and source flags are guarded to False.
    ''' </summary>
    Protected Overrides Function GetThumbnailViewModelOrNothing(index As Integer, data As Byte()) As ThumbnailViewModel
        Dim subItem = GetSubItemOrNothing(index)
        Return New ThumbnailViewModel(IndexIsValid(index), GetThumbnailOrNothing(index), IsItemLinked(subItem), IsLinkBroken(subItem), subItem IsNot Nothing AndAlso IsItemLocked(subItem), subItem IsNot Nothing AndAlso IsSource)
    End Function

    ''' <summary>
    ''' A resolved linked deck's single thumbnail takes precedence; otherwise the slide's own
    ''' thumbnail is used, or Nothing for an invalid index.
    ''' </summary>
    Private Function GetThumbnailOrNothing(index As Integer) As Byte()
        Dim subItem = GetSubItemOrNothing(index)
        Dim linkedItemThumbnail = GetLinkedItemThumbnail(subItem?.LinkedSlideInformation)
        Return If(linkedItemThumbnail, subItem?.Thumbnail)
    End Function

    Private Function IsItemLinked(subItem As IStoredSlide) As Boolean
        Dim linkedItemInCache As ICache(Of IStoredSlideDeck) = GetLinkedItemInCache(GetLinkedStoredItemId(subItem))
        Return linkedItemInCache IsNot Nothing
    End Function

    ''' <summary>
    ''' Example: a slide whose link points at a deck missing from the cache, or at a deck with three
    ''' slides, has LinkedSlideInformation but no resolved item, so it counts as broken.
    ''' </summary>
    Private Function IsLinkBroken(subItem As IStoredSlide) As Boolean
        Dim linkedItemInCache As ICache(Of IStoredSlideDeck) = GetLinkedItemInCache(GetLinkedStoredItemId(subItem))
        Return subItem?.LinkedSlideInformation IsNot Nothing AndAlso linkedItemInCache Is Nothing
    End Function

    ''' <summary>
    ''' Unlinked slides use their own flag, and resolved links use the linked deck's IsLockedDeck.
    ''' Unresolved links fall back to the slide's own flag.
    ''' </summary>
    Private Function IsItemLocked(storedItem As IStoredSlide) As Boolean
        If storedItem.LinkedSlideInformation Is Nothing Then Return storedItem.IsLocked
        Dim linkedItemInCache As ICache(Of IStoredSlideDeck) = GetLinkedItemInCache(storedItem.LinkedSlideInformation.StoredItemId)
        Return If(linkedItemInCache Is Nothing, storedItem.IsLocked, linkedItemInCache.StoredItem.IsLockedDeck)
    End Function

    ''' <summary>
    ''' The current linked-slide information depends on the same link lookups as the thumbnails, so
    ''' it is refreshed with them.
    ''' </summary>
    Protected Overrides Sub NotifyThumbnailsChanged()
        MyBase.NotifyThumbnailsChanged()
        NotifyPropertiesChanged(NameOf(CurrentItemLinkedSlide))
    End Sub

    ''' <summary>
    ''' Null propagation yields Nothing for a null slide or a slide without link information, and
    ''' GetLinkedItemInCache then returns Nothing.
    ''' </summary>
    Private Shared Function GetLinkedStoredItemId(subItem As IStoredSlide) As String
        Return subItem?.LinkedSlideInformation?.StoredItemId
    End Function

    Private Function GetSubItemOrNothing(index As Integer) As IStoredSlide
        If Not IndexIsValid(index) Then Return Nothing
        Return _cachedItem.StoredItem.SubItems(index)
    End Function

    Private Function GetLinkedItemThumbnail(linkedSlideInfo As LibrarySlideInfo) As Byte()
        Dim linkedItemInCache As ICache(Of IStoredSlideDeck) = GetLinkedItemInCache(linkedSlideInfo?.StoredItemId)
        Return If(linkedItemInCache Is Nothing, Nothing, GetSubItemThumbnail(linkedItemInCache))
    End Function

    ''' <summary>
    ''' Every link check funnels through here. The result is Nothing for a null id, for an id absent
    ''' from the cache, or for a deck that is not single-slide.
    ''' </summary>
    Protected Overridable Function GetLinkedItemInCache(storedItemId As String) As ICache(Of IStoredSlideDeck)
        If storedItemId Is Nothing Then Return Nothing
        Dim linkedItemInCache = LinkedSlidesCacheHelper.GetElement(storedItemId)
        If linkedItemInCache Is Nothing Then Return Nothing
        Return If(ItemHasSingleSlide(linkedItemInCache), linkedItemInCache, Nothing)
    End Function

    Private Shared Function ItemHasSingleSlide(linkedItemInCache As ICache(Of IStoredSlideDeck)) As Boolean
        ' A missing item or stored item makes the chain yield Nothing, and comparing with True
        ' treats that as not single-slide.
        Return (linkedItemInCache?.StoredItem?.IsSingleSlide()).[Is](True)
    End Function

    Private Shared Function GetSubItemThumbnail(storedItem As ICache(Of IStoredSlideDeck)) As Byte()
        ' Single throws unless there is exactly one sub item; the only caller reaches it through
        ' GetLinkedItemInCache, which keeps only single-slide decks.
        Return storedItem.StoredItem.SubItems.Single.Thumbnail
    End Function

    Protected Overrides Function UserConfirmsDeletion() As Boolean
        ' Decks marked as a source show the linked-slides warning instead of the base
        ' confirmation.
        Return If(IsSource, LinkedSlidesSourceWarning.UserConfirmsSlideDeletion(), MyBase.UserConfirmsDeletion())
    End Function

    Protected Overrides Function UserConfirmsEdition() As Boolean
        ' The replacement warning appears only when the deck is a source and more than one slide
        ' is selected in PowerPoint.
        Return If(SelectionHasSeveralSlides() AndAlso IsSource, LinkedSlidesSourceWarning.UserConfirmsSlideReplacement(), MyBase.UserConfirmsEdition())
    End Function

    Private Shared Function SelectionHasSeveralSlides() As Boolean
        ' With no active slide range, the result is Nothing and the check returns False.
        Dim selectedSlideRange = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
        Return selectedSlideRange IsNot Nothing AndAlso selectedSlideRange.Count > 1
    End Function

    Public Overridable ReadOnly Property IsSource As Boolean
        Get
            Return _cachedItem.StoredItem.IsSource
        End Get
    End Property

    Public ReadOnly Property InsertSlidesLabel As String
        Get
            ' Example: 3 selected slides format InsertSlidesFormat with 3, while 1 or 0 selected
            ' give the singular InsertSlide label.
            Dim nb = SelectedSubItemIndexes.Count
            Return If(nb > 1,
                      String.Format(Messages.Instance.LibraryItemPopup.InsertSlidesFormat, nb),
                      Messages.Instance.LibraryItemPopup.InsertSlide)
        End Get
    End Property

    Public ReadOnly Property InsertDeckLabel As String
        Get
            ' Counts every sub item, not the selection: a 2-slide deck shows InsertDeck, and a
            ' 1-slide deck shows InsertSlide.
            Return If(SubItemsCount > 1, Messages.Instance.LibraryItemPopup.InsertDeck, Messages.Instance.LibraryItemPopup.InsertSlide)
        End Get
    End Property

    Public Overrides ReadOnly Property EditCommand As ICommand
        Get
            Return New AdminCommand(
                Async Function()
                    ' The action is recorded before replacement starts, with True as its flag,
                    ' against the item id and distant path.
                    LastPublishAction.RecordActionOnItem(CachedItem.StoredItem.Id, CachedItem.CachedStorageUnit.DistantPath, True)
                    Await DoReplaceWithWindowAsync()
                End Function,
                $"Edit {TypeName}",
                UserIsAdmin,
                EditChecks, EditDeleteCommandOptions).PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property

    ''' <summary>
    ''' Wraps DoReplaceAsync(True) as a parameterless task so it fits the lambda's await.
    ''' </summary>
    Private Async Function DoReplaceWithWindowAsync() As Task
        Await DoReplaceAsync(True)
    End Function

    Private Async Function InsertIntoNewPresentationAsync() As Task
        CloseContextMenu()
        ' Stats are tracked only after insertion completes, carrying metadata built from the
        ' cached item.
        Await InsertSlidesIntoNewPresentationAsync(True)
        Dim inserter = New CachedItemMetadata(_cachedItem)
        StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertInNewPresentation, inserter)
    End Function

    ''' <summary>
    ''' Public entry point: the caller receives the filled presentation and owns it, since it is not
    ''' closed here.
    ''' </summary>
    Public Async Function InsertSlidesIntoNewPresentationAsync(withWindow As Boolean) As Task(Of Presentation)
        Dim temporarySourcePresentation = OpenCachedPresentationAsNew(withWindow)
        Await InsertSlidesIntoPresentationAsync(temporarySourcePresentation)
        Return temporarySourcePresentation
    End Function

    Private Async Function InsertAndFitAsync() As Task
        StatsTracker.TrackSingleAction(LorviLinActions.PPTLibInsertAndResizeSlideDeck)
        Dim app = Engine.PowerPoint.Application
        Dim dst = app.ActivePresentation

        ' dst is read before src is opened, so it refers to the presentation active when the
        ' command ran. The Finally block closes src even if insertion or migration throws.
        Const createItemInNewWindow = True
        Dim src = OpenCachedPresentationAsNew(createItemInNewWindow)
        Try
            Await InsertSlidesIntoPresentationAsync(src)
            MigrateSlidesToDestination(src, dst)
        Finally
            src.CloseAndRelease
        End Try
    End Function

    Private Async Function InsertSlidesIntoPresentationAsync(temporarySourcePresentation As Presentation) As Task
        ' Fills the temporary presentation from the cached item, passing subsection markers and
        ' the extra stat through.
        Dim inserter = New SlidesInserterIntoNewPresentation(_cachedItem, temporarySourcePresentation, New SubsectionMarkersHandler, _userInsertItemExtraStat)
        Await inserter.InsertAsync
    End Function

End Class
End Namespace
