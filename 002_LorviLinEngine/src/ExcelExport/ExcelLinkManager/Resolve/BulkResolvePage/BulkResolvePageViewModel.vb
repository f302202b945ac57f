' View model for a page that resolves a group of links together, where the page's issue type is
' taken from the first link's status. The constructor wraps each incoming link in a pre-selected
' LinkViewModel and subscribes to repository events. TryInitializeAsync must then fill the
' potential sources container, which calls back into GetPotentialSourceViewModelsValidForEachLink.
' The resolve toggle runs ResolveAsync with or without permanent assignment once a link and a
' source are selected. Repository updates and removals are dispatched to the main thread and prune
' the list, and an emptied page navigates back. Dispose detaches the repository handlers.
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Updater
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage

    Public Class BulkResolvePageViewModel
        Inherits NotifyPropertyChangedBase
        Implements IPageViewModel

        Private ReadOnly _linksUpdater As ILinksUpdater
        Private ReadOnly _linkRepository As ILinkRepository
        Private ReadOnly _mainThreadDispatcher As IThreadDispatcher
        ''' <summary>
        ''' Both extractors are called as delegates, and only from
        ''' GetPotentialSourceViewModelsValidForEachLink.
        ''' </summary>
        Private ReadOnly _potentialSourceExtractor As PotentialSourceExtractor
        Private ReadOnly _timeExtractor As DateExtractor

        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService

        Public ReadOnly Property PotentialSourcesContainer As PotentialSourcesContainer

        Public ReadOnly Property Links As New ObjectModel.ObservableCollection(Of LinkViewModel)

        ''' <summary>
        ''' Links.First throws on an empty collection, so this and IssueTypeDescription need at
        ''' least one link; RemoveLinks leaves the page as soon as the list empties.
        ''' </summary>
        Public ReadOnly Property IssueTypeName As String
            Get
                Return Links.First.Link.Status.Name()
            End Get
        End Property

        Public ReadOnly Property IssueTypeDescription As String
            Get
                Return Links.First.Link.Status.Description()
            End Get
        End Property

        ''' <summary>
        ''' The getter is True only when every link is selected, and also for an empty list.
        ''' </summary>
        Public Property AllLinksSelected As Boolean
            Get
                Return Links.All(Function(linkViewModel) linkViewModel.IsSelected)
            End Get
            Set(value As Boolean)
                ' The assigned value is not read: if every link is selected, all are deselected,
                ' otherwise all are selected. Each change raises OnLinkPropertyChanged, so
                ' notifications repeat once per link.
                Dim currentState = AllLinksSelected
                Links.ForEach(Sub(linkViewModel) linkViewModel.IsSelected = Not currentState)
            End Set
        End Property

        Public ReadOnly Property BackToPreviousPageCommand As New ActionCommand(AddressOf RequestBackToPreviousPage, True, "Resolve Page - Back to previous page")
        Public ReadOnly Property ResolveToggleButtonViewModel As ResolveToggleButtonViewModel

        Public Sub New(links As ICollection(Of LinkWithAssociatedSlide),
                       linksUpdater As ILinksUpdater,
                       linkRepository As ILinkRepository,
                       excelLinkManagerNavigationService As IExcelLinkManagerNavigationService,
                       mainThreadDispatcher As IThreadDispatcher,
                       potentialSourceExtractor As PotentialSourceExtractor,
                       timeExtractor As DateExtractor)

            _linksUpdater = linksUpdater
            _linkRepository = linkRepository

            _excelLinkManagerNavigationService = excelLinkManagerNavigationService

            _mainThreadDispatcher = mainThreadDispatcher
            _potentialSourceExtractor = potentialSourceExtractor
            _timeExtractor = timeExtractor

            ' The first delegate resolves without permanently assigning the source (False); the
            ' second passes True.
            ResolveToggleButtonViewModel = New ResolveToggleButtonViewModel(Function() ResolveAsync(False), Function() ResolveAsync(True))

            ' The container gets a factory rather than a list, so each refresh recomputes from
            ' whatever links are still in Links.
            PotentialSourcesContainer = New PotentialSourcesContainer(Function() GetPotentialSourceViewModelsValidForEachLink())
            AddHandler PotentialSourcesContainer.SelectionChanged, AddressOf UpdateResolveToggleButtonState

            links.ForEach(Sub(link)
                              ' Every link starts selected, so AllLinksSelected is True right
                              ' after construction.
                              Dim linkViewModel As New LinkViewModel(link) With {.IsSelected = True}
                              AddHandler linkViewModel.PropertyChanged, AddressOf OnLinkPropertyChanged
                              Me.Links.Add(linkViewModel)
                          End Sub)

            AddHandlers()

        End Sub

        <Diagnostics.DebuggerStepThrough>
        Public Async Function TryInitializeAsync() As Task Implements IPageViewModel.TryInitializeAsync
            ' A failed refresh is swallowed and the page navigates back instead of surfacing the
            ' exception.
            Try
                Await PotentialSourcesContainer.RefreshPotentialSourcesAsync()
            Catch ex As Exception
                _excelLinkManagerNavigationService.NavigateToPreviousPage(Me)
            End Try
        End Function


#Region "Links"

        Private Sub AddHandlers()
            AddHandler _linkRepository.LinksUpdated, AddressOf OnLinksUpdate
            AddHandler _linkRepository.LinksRemoved, AddressOf OnLinksRemoved
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _linkRepository.LinksUpdated, AddressOf OnLinksUpdate
            RemoveHandler _linkRepository.LinksRemoved, AddressOf OnLinksRemoved
        End Sub

        Private Sub OnLinkPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            If e.PropertyName = NameOf(LinkViewModel.IsSelected) Then
                NotifyPropertiesChanged(NameOf(AllLinksSelected))
                UpdateResolveToggleButtonState()
            End If
        End Sub

        Private Sub OnLinksUpdate(updates As IList(Of LinkUpdate))
            ' Updates without an old link cannot be matched by id, so they are dropped before
            ' dispatching.
            Dim updatesFromOldLinkWithAssociatedSlideList = updates.Where(Function(update) update.OldLinkWithAssociatedSlide IsNot Nothing).ToList
            _mainThreadDispatcher.Dispatch(Sub()
                                               ' ToDictionary throws if two updates carry the same
                                               ' old id.
                                               Dim updatesPerId = updatesFromOldLinkWithAssociatedSlideList.ToDictionary(Function(update) update.OldLinkWithAssociatedSlide?.Id, Function(update) update)
                                               ' A link leaves the page when its update gives it a
                                               ' status other than the first link's. With status A
                                               ' on links 1, 2 and 3, an update moving 2 to B
                                               ' removes 2, and an update keeping 3 at A leaves it.
                                               ' Removal happens after the query, so the First used
                                               ' for comparison stays fixed while filtering.
                                               Dim linkViewModelsWithUpdatedStatus = Links.Where(Function(linkViewModel)
                                                                                                     Return updatesPerId.ContainsKey(linkViewModel.Link.Id) AndAlso
                                                                                                            updatesPerId(linkViewModel.Link.Id).NewLinkWithAssociatedSlide.Status <> Links.First.Link.Status
                                                                                                 End Function).ToList

                                               RemoveLinks(linkViewModelsWithUpdatedStatus)
                                           End Sub)
        End Sub

        Private Sub OnLinksRemoved(linkWithAssociatedSlides As IList(Of LinkWithAssociatedSlide))
            _mainThreadDispatcher.Dispatch(Sub()
                                               ' Ids go into a hash set so each view model is
                                               ' checked with one lookup.
                                               Dim linksToRemoveIds = linkWithAssociatedSlides.Select(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Id).ToHashSet
                                               Dim linkViewModelsToRemove = Links.Where(Function(linkViewModel) linksToRemoveIds.Contains(linkViewModel.Link.Id)).ToList

                                               RemoveLinks(linkViewModelsToRemove)
                                           End Sub)
        End Sub

        Private Sub RemoveLinks(linksToRemove As List(Of LinkViewModel))
            ' Handlers are detached first so removed view models no longer update selection state
            ' on this page.
            linksToRemove.ForEach(Sub(viewModel) RemoveHandler viewModel.PropertyChanged, AddressOf OnLinkPropertyChanged)
            Links.RemoveRange(linksToRemove)
            NotifyPropertiesChanged(NameOf(AllLinksSelected))
            UpdateResolveToggleButtonState()

            ' An empty page has no issue type to show, so it returns to the previous page.
            If Not Links.Any Then
                RequestBackToPreviousPage()
            End If
        End Sub

        Private Sub RequestBackToPreviousPage()
            _excelLinkManagerNavigationService.NavigateToPreviousPage(Me)
        End Sub

#End Region

#Region "PotentialSources"

        Private Function GetPotentialSourceViewModelsValidForEachLink() As List(Of PotentialSourceViewModel)
            ' The extractor receives the links' LorviLinLink values that are LorviLinLinkBase, and
            ' its result is read by position below.
            Dim potentialSources = _potentialSourceExtractor.Invoke(Links.Select(Function(linkViewModel) linkViewModel.Link.LorviLinLink).OfType(Of ImportExcel.LorviLinLink.LorviLinLinkBase).ToList)
            ' Each link is paired with the extractor result at its own index and the date
            ' extracted from its link, then flattened into (link, import source, source info)
            ' tuples, one per candidate.
            Dim linkWithImportInfo = Links.SelectMany(Function(linkViewModel, i) ImportExcel.UpdateAll.SourceInfo.CreateImportSourceToSourceInfo(potentialSources(i), _timeExtractor.Invoke(linkViewModel.Link.LorviLinLink)).
                                                      Select(Function(importSourceWithSourceInfo) (linkViewModel.Link, importSourceWithSourceInfo.Key, importSourceWithSourceInfo.Value))).ToList

            ' Only source infos that every link can use survive, so one choice can resolve all
            ' links.
            Dim groups = GetSourceInfosValidForAllLinks(linkWithImportInfo)

            ' Each surviving group becomes one selectable source holding the link/import source
            ' pair of every link in the group.
            Dim potentialSourceViewModels = groups.Select(Function(grouping) New PotentialSourceViewModel(grouping.Select(Function(groupElement) New LinkWithImportSource(groupElement.Item1, groupElement.Item2)).ToArray)).ToList

            Return potentialSourceViewModels
        End Function

        Private Shared Function GetSourceInfosValidForAllLinks(linkWithImportInfo As List(Of (link As LinkWithAssociatedSlide, importSource As ImportExcel.Source.IImportSource, sourceInfo As ImportExcel.UpdateAll.SourceInfo))) As IEnumerable(Of IGrouping(Of ImportExcel.UpdateAll.SourceInfo, (link As LinkWithAssociatedSlide, importSource As ImportExcel.Source.IImportSource, sourceInfo As ImportExcel.UpdateAll.SourceInfo)))
            ' Counts distinct links that produced at least one candidate. With links L1 (infos X,
            ' Y) and L2 (info X), the total is 2; group X has 2 entries and is kept, and Y has 1
            ' and is dropped.
            Dim totalNumberOfLinks = linkWithImportInfo.Select(Function(linkImportSource) linkImportSource.link).Distinct.Count

            ' Grouping uses SourceInfo equality, so candidates from different links meet when
            ' their infos compare equal.
            Dim groups = linkWithImportInfo.GroupBy(Function(linkImportSource) linkImportSource.sourceInfo, Function(importSource) importSource)

            Dim filtered = groups.Where(Function(grouping) grouping.Count = totalNumberOfLinks).Select(Function(grouping) grouping)
            Return filtered
        End Function


        Private Sub UpdateResolveToggleButtonState()
            ' Resolving needs at least one selected link and at least one selected source; this
            ' runs on link selection, source selection and link removal.
            If Links.Any(Function(linkViewModel) linkViewModel.IsSelected) AndAlso PotentialSourcesContainer.PotentialSources.Any(Function(potentialSourceViewModel) potentialSourceViewModel.Selected) Then
                ResolveToggleButtonViewModel.IsEnabled = True
            Else
                ResolveToggleButtonViewModel.IsEnabled = False
            End If
        End Sub

#End Region

#Region "ResolveLink"

        <Diagnostics.DebuggerStepThrough>
        Private Async Function ResolveAsync(permanentlyAssignSource As Boolean) As Task
            ' Only selected links are resolved, even though the chosen source holds pairs for
            ' every link.
            Dim selectedLinkIds = Links.Where(Function(linkViewModel) linkViewModel.IsSelected).
                                        Select(Function(linkViewModel) linkViewModel.Link.Id).
                                        ToHashSet

            ' Single requires exactly one selected source and throws for zero or several.
            Dim importSourceToUpdate = PotentialSourcesContainer.PotentialSources.Single(Function(potentialSourceViewModel) potentialSourceViewModel.Selected).
                                                                                  LinkWithImportSources.Where(Function(linkWithImportSource) selectedLinkIds.Contains(linkWithImportSource.Link.Id)).
                                                                                  Select(Function(linkWithImportSource) (linkWithImportSource.Link, linkWithImportSource.ImportSource)).
                                                                                  ToList

            ' The updater's result decides whether the page must refresh its candidates and report
            ' an error.
            Dim updateResult = Await _linksUpdater.Resolve(importSourceToUpdate, permanentlyAssignSource)

            Await ExecuteOperationBasedOn(updateResult)
        End Function

        <Diagnostics.DebuggerStepThrough>
        Private Async Function ExecuteOperationBasedOn(updateResult As ResolveResult) As Task
            ' For deleted sources or a missing Excel, candidates are refreshed before throwing so
            ' the list is current when the localized message appears. Other results do nothing
            ' here, and links drop out through the repository events.
            Select Case updateResult
                Case ResolveResult.OneOrMoreSourcesDeleted
                    Await PotentialSourcesContainer.RefreshPotentialSourcesAsync
                    Throw New ErrorMessageException(Language.Messages.Instance.ExcelWordPptLink.UpdateWbList)
                Case ResolveResult.ExcelMissing
                    Await PotentialSourcesContainer.RefreshPotentialSourcesAsync
                    Throw New ErrorMessageException(Language.Messages.Instance.Excel.ExcelMissing)
            End Select
        End Function


#End Region


        ''' <summary>
        ''' Only repository subscriptions are removed, so the repository stops calling into a closed
        ''' page.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandlers()
        End Sub

    End Class

End Namespace
