Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' Makes the pane's view model of a cached item, after the kind of item it stores. Items the
    ''' pane does not show, such as notification files, get none.
    ''' </summary>
    Public Module ItemViewModelFactory
        Public Function BuildViewModels(searchResults As IEnumerable(Of ISearchResult), suggestionsLibrary As ISuggestionsLibrary,
                                        attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer) As IEnumerable(Of ItemViewModel)
            Return searchResults.
                Select(Function(result) CreateItemViewModel(result.CachedItem, suggestionsLibrary, attachedPopupWindowDisplayer, LorviLinActions.NoTrack)).
                Where(Function(itemViewModel) itemViewModel IsNot Nothing)
        End Function

        Public Function CreateItemViewModel(cachedItem As ICache(Of IStoredItem), suggestionsLibrary As ISuggestionsLibrary,
                                            attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer, userInsertItemExtraStat As LorviLinActions) As ItemViewModel
            Select Case True
                Case TypeOf cachedItem Is ICache(Of IStoredDynamicTemplate)
                    Return New PowerPointTemplateItemViewModel(DirectCast(cachedItem, ICache(Of IStoredDynamicTemplate)), attachedPopupWindowDisplayer)
                Case TypeOf cachedItem Is ICache(Of IStoredSlideDeck)
                    Return New PowerpointSlideDeckItemViewModel(DirectCast(cachedItem, ICache(Of IStoredSlideDeck)), suggestionsLibrary,
                                                                New Lazy(Of LinkedSlidesCacheHelper)(AddressOf LinkedSlidesCacheHelper.Build),
                                                                attachedPopupWindowDisplayer, userInsertItemExtraStat)
                Case TypeOf cachedItem Is ICache(Of IPowerpointStoredShape)
                    Return New OldPowerPointShapeItemViewModel(DirectCast(cachedItem, ICache(Of IPowerpointStoredShape)), attachedPopupWindowDisplayer)
                Case TypeOf cachedItem Is ICache(Of IStoredShape)
                    Return New ShapeItemViewModel(DirectCast(cachedItem, ICache(Of IStoredShape)), attachedPopupWindowDisplayer, userInsertItemExtraStat)
                Case TypeOf cachedItem Is ICache(Of IStoredSheetDeck)
                    Return New ExcelSheetDeckItemViewModel(DirectCast(cachedItem, ICache(Of IStoredSheetDeck)), attachedPopupWindowDisplayer)
                Case TypeOf cachedItem Is ICache(Of IStoredWorkbook)
                    Return New ExcelWorkbookItemViewModel(DirectCast(cachedItem, ICache(Of IStoredWorkbook)), attachedPopupWindowDisplayer)
                Case TypeOf cachedItem Is ICache(Of IStoredDocument)
                    Return New WordDocumentItemViewModel(DirectCast(cachedItem, ICache(Of IStoredDocument)), attachedPopupWindowDisplayer)
                Case TypeOf cachedItem Is ICache(Of IStoredRange)
                    Return New WordRangeItemViewModel(DirectCast(cachedItem, ICache(Of IStoredRange)), attachedPopupWindowDisplayer)
                Case Else
                    Return Nothing
            End Select
        End Function
    End Module
End Namespace
