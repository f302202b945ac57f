Imports System.Threading.Tasks
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ImportExcel.Source.SourceAvailability

Namespace ExcelExport.ExcelLinkManager.Repository
    ''' <summary>
    ''' The links of the presentation, read once from its slides and kept in memory. Updates,
    ''' resolutions and breaks change the kept links and tell the link manager's views.
    ''' </summary>
    Public Class CachingLinkRepository
        Implements ICachingLinkRepository

        Private ReadOnly _presentationExtractor As IPresentationExtractor
        Private ReadOnly _lock As New Object()
        Private _links As New List(Of LinkWithAssociatedSlide)

        Public Event LinksAdded(links As IList(Of LinkWithAssociatedSlide)) Implements ILinkRepository.LinksAdded
        Public Event LinksRemoved(links As IList(Of LinkWithAssociatedSlide)) Implements ILinkRepository.LinksRemoved
        Public Event LinksUpdated(updates As IList(Of LinkUpdate)) Implements ILinkRepository.LinksUpdated
        Public Event Loaded(size As Integer) Implements ILinksCache.Loaded
        Public Event ExceptionWhileLoading(ex As Exception) Implements ILinksCache.ExceptionWhileLoading
        Public Event Refreshing() Implements ILinksCache.Refreshing
        Public Event Refreshed(size As Integer) Implements ILinksCache.Refreshed
        Public Event ExceptionWhileRefreshing(ex As Exception) Implements ILinksCache.ExceptionWhileRefreshing

        Public Sub New(presentationExtractor As IPresentationExtractor)
            _presentationExtractor = presentationExtractor
        End Sub

        ''' <summary>The user names under which the links were last exported or updated.</summary>
        Public ReadOnly Property AllLinkUpdateAuthors As IEnumerable(Of String)
            Get
                Return GetAllLinks().Select(Function(link) link.LorviLinLink.StoredSourceInformation.UserName) _
                    .Where(Function(author) Not String.IsNullOrEmpty(author)).Distinct().ToList()
            End Get
        End Property

        Public Function GetAllLinks() As List(Of LinkWithAssociatedSlide) Implements ILinkRepository.GetAllLinks
            SyncLock _lock
                Return _links.ToList()
            End SyncLock
        End Function

        Public Async Function LoadAsync() As Task Implements ILinksCache.LoadAsync
            Try
                Dim links = Await Task.Run(Function() ExtractLinks())
                SyncLock _lock
                    _links = links
                End SyncLock
                RaiseEvent Loaded(links.Count)
            Catch ex As Exception
                RaiseEvent ExceptionWhileLoading(ex)
            End Try
        End Function

        ''' <summary>Reads the slides again: links gone are removed, new ones added, the others kept with their state.</summary>
        Public Async Function RefreshAsync() As Task Implements ILinksCache.RefreshAsync
            RaiseEvent Refreshing()
            Try
                Dim current = Await Task.Run(Function() ExtractLinks())
                Dim removed, added As List(Of LinkWithAssociatedSlide)
                SyncLock _lock
                    Dim currentIds = New HashSet(Of String)(current.Select(Function(link) link.Id))
                    Dim knownIds = New HashSet(Of String)(_links.Select(Function(link) link.Id))
                    removed = _links.Where(Function(link) Not currentIds.Contains(link.Id)).ToList()
                    added = current.Where(Function(link) Not knownIds.Contains(link.Id)).ToList()
                    _links = _links.Except(removed).Concat(added).ToList()
                End SyncLock
                If removed.Any() Then RaiseEvent LinksRemoved(removed)
                If added.Any() Then RaiseEvent LinksAdded(added)
                RaiseEvent Refreshed(GetAllLinks().Count)
            Catch ex As Exception
                RaiseEvent ExceptionWhileRefreshing(ex)
            End Try
        End Function

        ''' <summary>What an update outside the pane gave, link by link (found by its former ID).</summary>
        Public Function SetLinkInformation(existingLinkInformation As List(Of LinkInformation)) As Task Implements ILinkRepository.SetLinkInformation
            Dim links = GetAllLinks()
            Dim updates = existingLinkInformation _
                .Select(Function(information) (information, link:=links.FirstOrDefault(Function(l) l.Id = information.OldLinkId))) _
                .Where(Function(pair) pair.link IsNot Nothing) _
                .Select(Function(pair) New LinkUpdate(pair.link, New LinkWithAssociatedSlide(If(pair.information.UpdatedLink, pair.link.LorviLinLink), pair.link.NativeSlide, pair.information.PotentialSourcesInfo) With {
                    .Status = GetStatus(pair.information.Result, pair.information.SourceAvailabilityType)})) _
                .ToList()
            Return ProcessAsync(updates)
        End Function

        Public Function ProcessAsync(updates As IList(Of LinkUpdate)) As Task Implements ILinkRepository.ProcessAsync
            SyncLock _lock
                For Each update In updates
                    Dim index = _links.FindIndex(Function(link) link Is update.OldLinkWithAssociatedSlide OrElse link.Id = update.OldLinkWithAssociatedSlide.Id)
                    If index >= 0 Then _links(index) = update.NewLinkWithAssociatedSlide
                Next
            End SyncLock
            If updates.Any() Then RaiseEvent LinksUpdated(updates)
            Return Task.CompletedTask
        End Function

        ''' <summary>Links whose link was broken are no longer links of the presentation.</summary>
        Public Function ProcessBrokenLinksAsync(links As List(Of LorviLinLinkBase)) As Task Implements ILinkRepository.ProcessBrokenLinksAsync
            Dim brokenIds = New HashSet(Of String)(links.Select(Function(link) link.ExportedData.ID))
            Dim removed As List(Of LinkWithAssociatedSlide)
            SyncLock _lock
                removed = _links.Where(Function(link) brokenIds.Contains(link.Id)).ToList()
                _links = _links.Except(removed).ToList()
            End SyncLock
            If removed.Any() Then RaiseEvent LinksRemoved(removed)
            Return Task.CompletedTask
        End Function

        ''' <summary>The state a link is shown in after an update gave this result.</summary>
        Friend Shared Function GetStatus(result As UpdateResult, availability As SourceAvailabilityType) As LinkWithAssociatedSlide.UpdateStatus
            Select Case availability
                Case SourceAvailabilityType.SourceSheetProtected
                    Return LinkWithAssociatedSlide.UpdateStatus.SourceSheetIsProtected
                Case SourceAvailabilityType.SourceWbFinal
                    Return LinkWithAssociatedSlide.UpdateStatus.SourceWorkbookIsReadOnly
                Case SourceAvailabilityType.SourceIsHidden
                    Return LinkWithAssociatedSlide.UpdateStatus.SourceIsHidden
                Case SourceAvailabilityType.SourceChartIsGrouped
                    Return LinkWithAssociatedSlide.UpdateStatus.SourceChartIsGrouped
            End Select
            Select Case result
                Case UpdateResult.Ok
                    Return LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated
                Case UpdateResult.NoSource
                    Return LinkWithAssociatedSlide.UpdateStatus.NoSourcesIssue
                Case UpdateResult.MultipleSourcesConflict
                    Return LinkWithAssociatedSlide.UpdateStatus.MultipleSourcesIssue
                Case UpdateResult.DateConflict
                    Return LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue
                Case Else
                    Return LinkWithAssociatedSlide.UpdateStatus.NotUpdated
            End Select
        End Function

        Private Function ExtractLinks() As List(Of LinkWithAssociatedSlide)
            Return _presentationExtractor.GetLinksInSlides(_presentationExtractor.GetSlides())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _lock
                _links = New List(Of LinkWithAssociatedSlide)
            End SyncLock
        End Sub
    End Class
End Namespace
