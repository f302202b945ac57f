' Holds the deck whose linked slides are being viewed and whether their sources are displayed. It
' also turns the selected linked slide's source into search results. HideView clears the display
' flag, raises SourcesHidden with the deck, and then clears the deck.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class LinkedSlidesAsDeckViewModel
        Inherits NotifyPropertyChangedBase
        Implements ISlidesAsDeckViewModel

        Private _displaySources As Boolean

        Public Property DisplaySources As Boolean
            Get
                Return _displaySources
            End Get
            Set
                If value = _displaySources Then Return
                _displaySources = value
                NotifyPropertyChanged(NameOf(DisplaySources))
            End Set
        End Property

        Public ReadOnly Property HideViewCommand As ICommand = New ActionCommand(AddressOf HideView, True, "Library Hide Sources") Implements ISlidesAsDeckViewModel.HideViewCommand
        Public Sub HideView()
            DisplaySources = False
            ' The event is raised before SlidesAsDeck is set to Nothing, so handlers receive the
            ' deck that was showing.
            RaiseEvent SourcesHidden(SlidesAsDeck)
            SlidesAsDeck = Nothing
        End Sub
        Public Event SourcesHidden(selectedItem As PowerpointSlideDeckItemViewModel)

        Public Property SlidesAsDeck As PowerpointSlideDeckItemViewModel Implements ISlidesAsDeckViewModel.SlidesAsDeck

        Public Function GetSourceForSelectedLinkedSlideAsSearchResult() As ISearchResults
            ' The source is taken from the deck's current linked slide, and its cache is wrapped
            ' in a one-element list to build the results.
            Dim cache = SlidesAsDeck.CurrentItemLinkedSlide.CachedItem
            Dim searchResults As ISearchResults
            Dim cachedItems = New List(Of ICache(Of IStoredItem)) From {
                cache
            }

            searchResults = Search.SearchResults.FromCachedItems(cachedItems)
            ' SlidesAsDeck is an auto-property that raises no notification of its own, so bindings
            ' learn of both values here.
            NotifyPropertiesChanged(NameOf(DisplaySources), NameOf(SlidesAsDeck))
            Return searchResults
        End Function
    End Class


End Namespace
