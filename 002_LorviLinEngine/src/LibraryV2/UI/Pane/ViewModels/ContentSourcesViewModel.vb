' Builds and manages the library pane's tabs: a library tab, a favorites tab for integrators, a
' logo-finder tab, one tab per dynamic-library content source and a saved-searches tab. The
' constructor loads the content sources into _sources, then materializes the tab list from the
' BuildTabViewModels iterator at once, and that iterator also strips Brandfetch URLs out of
' _sources. Every selection goes through UpdateSelectedTab, which sets the IsSelected flags, sets
' SelectedContentSource according to the tab's kind and raises the Has* notifications.
' Saved-search view models are rebuilt from SavedSearchService and wired to handlers that apply,
' reapply or clear a search on the matching dynamic-library tab.
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.ContentSources
Imports LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Favorites
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.SavedSearches
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network
Imports LorviLin.Common.Serialization
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Exceptions
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.AddSource
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class ContentSourcesViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly Property PaneHost As IPaneHost
        Private ReadOnly _arrangeViewModel As IArrangeViewModel
        ''' <summary>
        ''' Raw content sources from ContentSourceProvider; PopBrandfetchSources removes entries
        ''' from it for good, so later rebuilds and saved-search matching see the list without them.
        ''' </summary>
        Private ReadOnly _sources As List(Of ContentSource)
        ''' <summary>
        ''' Feature state captured when the tab list was last built;
        ''' UpdateDynamicLibrariesVisibility compares it with the live state to decide whether to
        ''' rebuild.
        ''' </summary>
        Private _dynamicLibrariesActivated As Boolean
        Private ReadOnly _savedSearchService As SavedSearchService
        Private ReadOnly _userInfo As UserInfo
        ''' <summary>
        ''' Tab types that HasSelectedContentSource treats as library-like rather than as a dynamic
        ''' content source.
        ''' </summary>
        Private ReadOnly _libraryContentSourceTypes As New List(Of ContentSourceType)({ContentSourceType.Library, ContentSourceType.SavedSearches, ContentSourceType.Favorites})

        ''' <summary>
        ''' Optional; the SelectedContentSource setter closes its popup on every change of selection
        ''' and skips the call when this is Nothing.
        ''' </summary>
        Public AttachedPopupWindowDisplayer As AttachedPopupWindowDisplayer

        Public Property ContentSources As List(Of IContentSourceViewModel)

        Public ReadOnly Property FavoritesContentSource As FavoritesAsContentSourceViewModel
            Get
                Return Me.ContentSources.OfType(Of FavoritesAsContentSourceViewModel).FirstOrDefault
            End Get
        End Property

        Public ReadOnly Property SavedSearchContentSource As SavedSearchesAsContentSourceViewModel
            Get
                Return Me.ContentSources.OfType(Of SavedSearchesAsContentSourceViewModel).FirstOrDefault
            End Get
        End Property

        Public ReadOnly Property HasContentSources As Boolean
            Get
                ' Built lists always start with the library tab, so a count above one means at
                ' least one other tab exists.
                Return ContentSources IsNot Nothing AndAlso ContentSources.Count > 1
            End Get
        End Property

        Public ReadOnly Property HasSelectedLibrary As Boolean
            Get
                ' Selecting the "Slides & Shapes" tab sets SelectedContentSource to Nothing in
                ' SelectAndUpdate, which this reads as the library being selected.
                Return SelectedContentSource Is Nothing
            End Get
        End Property

        Public ReadOnly Property HasSelectedContentSource As Boolean
            Get
                Return SelectedContentSource IsNot Nothing AndAlso Not _libraryContentSourceTypes.Contains(SelectedContentSource.ContentSourceType)
            End Get
        End Property

        Public ReadOnly Property HasSelectedFavorites As Boolean
            Get
                Return SelectedContentSource IsNot Nothing AndAlso SelectedContentSource.ContentSourceType Is ContentSourceType.Favorites
            End Get
        End Property

        Public ReadOnly Property HasSelectedSavedSearches As Boolean
            Get
                Return SelectedContentSource IsNot Nothing AndAlso SelectedContentSource.ContentSourceType Is ContentSourceType.SavedSearches
            End Get
        End Property

        Private _selectedContentSource As IContentSourceViewModel

        Public Property SelectedContentSource As IContentSourceViewModel
            Get
                Return _selectedContentSource
            End Get
            Private Set(value As IContentSourceViewModel)
                ' Reselecting the same instance leaves any open popup alone; this setter raises no
                ' change notification itself.
                If ReferenceEquals(_selectedContentSource, value) Then Return
                _selectedContentSource = value
                AttachedPopupWindowDisplayer?.ClosePopup()
            End Set
        End Property

        Public ReadOnly Property SelectContentSourceCommand As ICommand

        Public Sub New(arrangeViewModel As IArrangeViewModel, paneHost As IPaneHost, userInfo As UserInfo)

            ' Assigns the backing field of the read-only auto-property; the command parameter must
            ' be an IContentSourceViewModel, or DirectCast throws.
            _SelectContentSourceCommand = New ActionCommand(Sub(o) UpdateSelectedTab(DirectCast(o, IContentSourceViewModel)), True, "Library Pane select content source")

            _arrangeViewModel = arrangeViewModel
            _PaneHost = paneHost
            _userInfo = userInfo
            _savedSearchService = New SavedSearchService(Config.LocalSettings.UserSettings.Instance)
            ' _sources must be filled before BuildTabViewModels runs, because the iterator reads
            ' and prunes it; ToList forces that to happen inside the constructor.
            _sources = ContentSourceProvider.GetContentSources.ToList()

            Me.ContentSources = BuildTabViewModels(paneHost).ToList()

            ' Recorded after the build so the first call to UpdateDynamicLibrariesVisibility does
            ' not rebuild needlessly.
            _dynamicLibrariesActivated = FeatureManager.GetInstance.IsFeatureActive(Licensing.Features.DynamicLibraries)
        End Sub

        Private Shared Function DynamicLibrariesActive() As Boolean
            Return FeatureManager.GetInstance.IsFeatureActive(Licensing.Features.DynamicLibraries)
        End Function

        Private Shared Function GetContentSourceForLogoFinder() As ContentSource
            Return New ContentSource() With {
                .Url = EndPoints.BrandfetchUrl,
                .FriendlyName = Messages.PowerPoint.ContentSource.LogoFinder,
                .ContentType = ContentRepository.Tombstone.Services.ContentType.Pictures
            }
        End Function

        Private Shared Function GetContentProviderReadService(contentSource As ContentSource) As IContentProviderReadServiceWithTemplates
            ' Hands the factory over as a delegate instead of building the provider service here.
            Return New LazyContentProviderReadServiceWithTemplates(Function() CreateContentProviderReadServiceWithTemplates(contentSource))
        End Function

        Private Function PopBrandfetchSources() As IEnumerable(Of ContentSource)
            ' Only the existence of these entries is used; the tab itself is built from
            ' GetContentSourceForLogoFinder, not from them.
            Dim brandfetchSources = _sources.Where(Function(source) PathHelper.IsBrandfetchPath(source.Url)).ToList()

            _sources.RemoveAll(Function(source) PathHelper.IsBrandfetchPath(source.Url))

            Return brandfetchSources
        End Function

        Private Shared Function CreateContentProviderReadServiceWithTemplates(contentSource As ContentSource) As IContentProviderReadServiceWithTemplates
            ' Reads the current user when the delegate runs, not the UserInfo passed to the
            ' constructor, since this method is Shared.
            Dim currentUserInfo = UserInfo.GetCurrentInstance
            Dim userIdentificationInfo = New UserIdentificationInfoDTO() With {
                .CodeClient = currentUserInfo.CodeClient,
                .Mail = currentUserInfo.Mail,
                .MachineCode = currentUserInfo.CodeMachine
            }
            Dim contentProviderFactory = LorviLin.ContentRepository.Tombstone.Services.ContentProviderFactory.CreateFromContentSource(contentSource)

            Return contentProviderFactory.Build(OptionSystem.IsAdminOrIntegrator, userIdentificationInfo)
        End Function

        Private Function GetSavedSearches() As IEnumerable(Of SavedSearchViewModel)
            ' Deferred query: each enumeration calls GetAllSavedSearches again and builds new view
            ' models with freshly attached handlers; searches that BuildViewModel rejects are
            ' dropped.
            Return (From search In _savedSearchService.GetAllSavedSearches
                    Select BuildViewModel(search)
                   ).Where(Function(vm) vm IsNot Nothing)
        End Function

        Private Function BuildViewModel(search As SavedSearch) As SavedSearchViewModel
            ' A search is shown only if its URL matches exactly one remaining source; for example,
            ' zero matches (source removed or popped as Brandfetch) or two matches both return
            ' Nothing.
            Dim matchingSources = _sources.Where(Function(s) PathsAreEqual(s.Url, search.ContentSourceUrl)).ToList()
            If matchingSources.Count <> 1 Then
                Return Nothing
            End If

            Dim contentType = matchingSources.First().ContentType
            Return BuildViewModelAndAddHandlers(search, contentType)
        End Function

        Private Shared Function PathsAreEqual(path1 As String, path2 As String) As Boolean
            ' Compares the structured-path forms rather than the raw strings.
            Return path1.ToStructuredPath().Equals(path2.ToStructuredPath())
        End Function

        Private Function BuildViewModelAndAddHandlers(search As SavedSearch, type As ContentType) As SavedSearchViewModel
            Dim result As New SavedSearchViewModel(type, search, _savedSearchService)

            ' Every view model built here gets handlers, and RemoveHandlers must detach the same
            ' three AddressOf targets before the view model is discarded.
            AddHandlers(result)

            Return result
        End Function

        Private Sub AddHandlers(viewModel As SavedSearchViewModel)
            AddHandler viewModel.ApplySavedSearch, AddressOf OnApplySavedSearch
            AddHandler viewModel.Renamed, AddressOf OnRenamedSearch
            AddHandler viewModel.Deleted, AddressOf OnDeletedSearch
        End Sub

        Private Sub RemoveHandlers(viewModel As SavedSearchViewModel)
            ' Called in SelectAndUpdate before the saved-search list is replaced, so the old view
            ' models stop calling back into this instance.
            RemoveHandler viewModel.ApplySavedSearch, AddressOf OnApplySavedSearch
            RemoveHandler viewModel.Renamed, AddressOf OnRenamedSearch
            RemoveHandler viewModel.Deleted, AddressOf OnDeletedSearch
        End Sub

        Private Sub OnApplySavedSearch(savedSearch As SavedSearch)
            Dim contentSourceUrl = savedSearch.ContentSourceUrl
            ' Only ContentSourceViewModel tabs are searched, so a URL belonging to another tab
            ' kind counts as unavailable.
            Dim contentSource = Me.ContentSources.OfType(Of ContentSourceViewModel)().FirstOrDefault(Function(cs) PathsAreEqual(cs.Url, contentSourceUrl))

            ' Tracked before the availability check, so failed applications are counted too.
            StatsTracker.TrackSingleAction(LorviLinActions.DynamicLibraryApplySavedSearch)

            If contentSource Is Nothing Then
                ' The source tab is gone, for example because the feature was turned off or the
                ' source was removed; a modal message is shown and nothing is selected.
                Dim contentNoLongerAvailableError As New InformationViewModel(Messages.LibraryV2.SavedSearches.ContentNoLongerAvailable, Nothing, Messages.Common2.Ok, False, True, Nothing)
                Dim window As New InformationWindow(contentNoLongerAvailableError)
                window.SaferShowDialogWithOwner(Nothing)
                Return
            End If

            ' The tab is selected first so that InitializeIfNeeded has run before the filters
            ' receive the search.
            UpdateSelectedTab(contentSource)

            contentSource.ContentSourceFiltersViewModel.Apply(savedSearch)
        End Sub

        Private Sub OnRenamedSearch(search As SavedSearch)
            Me.ContentSources.OfType(Of ContentSourceViewModel)().ForEach(Sub(contentSource)
                                                                              ' When the tab has no applied search the right side
                                                                              ' is Nothing, the comparison yields Nothing and If
                                                                              ' treats it as False, so only tabs showing this
                                                                              ' exact Id are reapplied.
                                                                              Dim isAttachedToCurrentSearch = search.Id = contentSource.ContentSourceFiltersViewModel.AppliedSearch?.Id
                                                                              If isAttachedToCurrentSearch Then
                                                                                  contentSource.ContentSourceFiltersViewModel.Apply(search)
                                                                              End If
                                                                          End Sub)
        End Sub

        Private Sub OnDeletedSearch(id As Guid)
            Me.ContentSources.OfType(Of ContentSourceViewModel)().ForEach(Sub(contentSource)
                                                                              ' Same matching as OnRenamedSearch: only tabs whose
                                                                              ' applied search has this Id lose their filters.
                                                                              Dim isAttachedToCurrentSearch = id = contentSource.ContentSourceFiltersViewModel.AppliedSearch?.Id
                                                                              If isAttachedToCurrentSearch Then
                                                                                  contentSource.ContentSourceFiltersViewModel.ClearAppliedSearch()
                                                                              End If
                                                                          End Sub)
        End Sub

        Public Sub FocusOnTab(tabName As String)
            ' Runs before the lookup so that a tab unlocked by a licence change since the last
            ' build can be found.
            UpdateDynamicLibrariesVisibility()

            Dim contentSourceViewModel = Me.ContentSources.FirstOrDefault(Function(cs) cs.FriendlyName = tabName)

            If contentSourceViewModel Is Nothing Then
                ' An unknown tab name only logs a warning; the current selection stays as it is.
                Log.Warning($"Can't focus on content source tab {tabName} because it is not in content sources list")
                Return
            End If

            UpdateSelectedTab(contentSourceViewModel)
        End Sub

        Private Sub UpdateDynamicLibrariesVisibility()
            ' No change in the DynamicLibraries feature means the existing tab instances are kept.
            If _dynamicLibrariesActivated = FeatureManager.GetInstance.IsFeatureActive(Licensing.Features.DynamicLibraries) Then
                Return
            End If

            ' Replaces every tab with a new instance, and PopBrandfetchSources may prune _sources
            ' again.
            Me.ContentSources = BuildTabViewModels(PaneHost).ToList()

            _dynamicLibrariesActivated = FeatureManager.GetInstance.IsFeatureActive(Licensing.Features.DynamicLibraries)

            NotifyPropertiesChanged(NameOf(Me.ContentSources), NameOf(Me.HasContentSources))
        End Sub

        Private Sub UpdateSelectedTab(contentSourceViewModel As IContentSourceViewModel)
            ' Flags are updated before SelectAndUpdate so that the tab's IsSelected is already set
            ' when its initialization runs.
            UpdateContentSourcesSelectedFlag(contentSourceViewModel)
            SelectAndUpdate(contentSourceViewModel)

            ' The Has* properties are computed from SelectedContentSource, so they are raised once
            ' it is final.
            NotifyPropertiesChanged(NameOf(HasSelectedLibrary), NameOf(HasSelectedContentSource), NameOf(HasSelectedSavedSearches), NameOf(HasSelectedFavorites))
        End Sub

        Private Sub UpdateContentSourcesSelectedFlag(contentSourceToSelect As IContentSourceViewModel)
            ' Already selected means the other flags were cleared when it was selected.
            If contentSourceToSelect.IsSelected Then
                Return
            End If

            ' Clearing every tab before setting one leaves the target as the only flagged entry in
            ' ContentSources.
            Me.ContentSources.ForEach(Sub(cs) cs.IsSelected = False)
            contentSourceToSelect.IsSelected = True
        End Sub

        Private Sub SelectAndUpdate(contentSourceViewModel As IContentSourceViewModel)
            ' This tab is identified by its display text; a Nothing selection is what
            ' HasSelectedLibrary reports as true.
            If contentSourceViewModel.FriendlyName = "Slides & Shapes" Then
                SelectedContentSource = Nothing
                Return
            End If

            Dim searchSourceViewModel = TryCast(contentSourceViewModel, SavedSearchesAsContentSourceViewModel)
            If searchSourceViewModel IsNot Nothing Then
                SelectedContentSource = contentSourceViewModel
                ' Detaches the old view models before Refresh replaces them, then reloads the
                ' searches from storage on every selection of this tab.
                searchSourceViewModel.SavedSearches.ForEach(AddressOf RemoveHandlers)

                Dim savedSearches = GetSavedSearches()
                searchSourceViewModel.Refresh(savedSearches)

                Return
            End If

            Dim favoritesSourceViewModel = TryCast(contentSourceViewModel, FavoritesAsContentSourceViewModel)
            If favoritesSourceViewModel IsNot Nothing Then
                SelectedContentSource = contentSourceViewModel
                Return
            End If

            ' Any tab that reaches this point must be a ContentSourceViewModel, or DirectCast
            ' throws InvalidCastException.
            Dim contentSource = DirectCast(contentSourceViewModel, ContentSourceViewModel)
            SelectedContentSource = contentSourceViewModel
            ' Only this branch raises SelectedContentSource explicitly, because the setter raises
            ' nothing.
            NotifyPropertyChanged(NameOf(SelectedContentSource))
            ' Content is loaded only when the tab is first shown.
            contentSource.InitializeIfNeeded()
        End Sub

        ''' <summary>
        ''' Yields tabs in display order: library, favorites, logo finder, dynamic sources, saved
        ''' searches; the filter and sorting preference repositories are shared by every tab built
        ''' in one pass.
        ''' </summary>
        Private Iterator Function BuildTabViewModels(host As IPaneHost) As IEnumerable(Of IContentSourceViewModel)
            Yield New LibraryAsContentSourceViewModel(host)

            ' Integrators only; favorites are read once, when the list is built.
            If OptionSystem.IsIntegrator Then
                Dim favoritesRepository As IFavoritesRepository = NinjectKernel.Get(Of IFavoritesRepository)()
                Yield New FavoritesAsContentSourceViewModel(host, NinjectKernel.Get(Of ILocalCache), favoritesRepository.GetAllFavorites())
            End If

            Dim serializationService As New JsonFileSerializationService
            Dim filterSelectionsPreferenceRepository As New JsonDynamicLibraryFilterSelectionsPreferenceRepository(serializationService)
            Dim sortingPreferenceRepository As New JsonDynamicLibrarySortingPreferenceRepository(serializationService)

            ' AndAlso means Brandfetch entries are removed only while dynamic libraries are
            ' active; the LogoFinder feature alone also adds the tab.
            If (DynamicLibrariesActive() AndAlso PopBrandfetchSources().Any()) OrElse FeatureManager.GetInstance().IsFeatureActive(Features.LogoFinder) Then
                Dim logoRequester As New LogoRequester
                Dim brandfetchSource = GetContentSourceForLogoFinder()
                Dim contentProviderReadServiceWithTemplates = GetContentProviderReadService(brandfetchSource)
                Yield New BrandfetchViewModel(brandfetchSource, contentProviderReadServiceWithTemplates, _arrangeViewModel, PaneHost, filterSelectionsPreferenceRepository, sortingPreferenceRepository, _savedSearchService, _userInfo, logoRequester)
            End If

            ' For example, with dynamic libraries active and only a Brandfetch URL in _sources,
            ' the pop empties the list and the result is library, optional favorites and the logo
            ' finder, with no saved-searches tab.
            If Not DynamicLibrariesActive() OrElse Not _sources.Any() Then
                Return
            End If

            ' One factory serves every remaining source, so all dynamic tabs share the same
            ' services and repositories.
            Dim viewModelFactory = New DynamicLibraryViewModelFactory(_arrangeViewModel, PaneHost, _savedSearchService, filterSelectionsPreferenceRepository, sortingPreferenceRepository)
            For Each source In _sources
                Dim contentProviderReadServiceWithTemplates = GetContentProviderReadService(source)
                Yield viewModelFactory.CreateContentSourceViewModel(source, contentProviderReadServiceWithTemplates)
            Next

            ' Built last, so BuildViewModel matches against the already pruned _sources.
            Dim searches = GetSavedSearches()

            Yield New SavedSearchesAsContentSourceViewModel(host, searches)
        End Function
    End Class
End Namespace
