' Funnels requests to synchronize library roots into one dataflow ActionBlock that runs the
' supplied callback on one batch at a time. Watcher posts go straight to that block. Full-sync
' posts pass through a BroadcastBlock linked to it. Per-root buffered actions pass through their
' own BufferBlock. The constructor must build the action block first, because the broadcast block
' links to it.
Imports System.Threading.Tasks.Dataflow
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization

    Public Class SynchronizationPoster
        Implements ISynchronizationPoster

        Private ReadOnly _trySynchronize As Action(Of IEnumerable(Of ILibraryRoot))
        Private ReadOnly _syncBlockForFullSync As BroadcastBlock(Of IEnumerable(Of ILibraryRoot))
        Private ReadOnly _syncBlockForLibraryWatchers As ActionBlock(Of IEnumerable(Of ILibraryRoot))

        Public Sub New(trySynchronize As Action(Of IEnumerable(Of ILibraryRoot)))
            If trySynchronize Is Nothing Then Throw New ArgumentNullException(NameOf(trySynchronize))

            _trySynchronize = trySynchronize
            _syncBlockForLibraryWatchers = CreateSynchronizeBlockForLibraryWatchers()
            _syncBlockForFullSync = CreateSynchronizeBlockForFullSync()
        End Sub

        Private Function CreateSynchronizeBlockForLibraryWatchers() As ActionBlock(Of IEnumerable(Of ILibraryRoot))
            ' With capacity 1, the item being processed fills the block, so Post is declined and
            ' the request dropped while a sync runs.
            Dim options = New ExecutionDataflowBlockOptions With {.BoundedCapacity = 1, .MaxDegreeOfParallelism = 1}
            Return New ActionBlock(Of IEnumerable(Of ILibraryRoot))(_trySynchronize, options)
        End Function

        Private Function CreateSynchronizeBlockForFullSync() As BroadcastBlock(Of IEnumerable(Of ILibraryRoot))
            Dim options = New DataflowBlockOptions With {.BoundedCapacity = 1}
            ' A full-sync request that arrives while the action block is busy is held here and
            ' offered when it frees up. A newer request replaces the held one.
            Dim linkingBlock = New BroadcastBlock(Of IEnumerable(Of ILibraryRoot))(Function(libraryRoots) libraryRoots, options)
            linkingBlock.LinkTo(_syncBlockForLibraryWatchers)

            Return linkingBlock
        End Function

        Public Sub PostForWatchers(libraryRoots As IList(Of ILibraryRoot)) Implements ISynchronizationPoster.PostForWatchers
            _syncBlockForLibraryWatchers.Post(libraryRoots)
        End Sub

        Public Sub PostForFullSync(libraryRoots As IList(Of ILibraryRoot)) Implements ISynchronizationPoster.PostForFullSync
            _syncBlockForFullSync.Post(libraryRoots)
        End Sub

        ''' <summary>
        ''' Each call creates a new buffer that stays linked to the action block.
        ''' </summary>
        Public Function CreateBufferedAction(libraryRoot As ILibraryRoot) As System.Action Implements ISynchronizationPoster.CreateBufferedAction
            Dim buffer = CreateAndLinkBufferBlock(_syncBlockForLibraryWatchers)
            ' The buffer holds one pending request for this root, so triggers that arrive while it
            ' is full are declined.
            Return Sub() buffer.Post(New ILibraryRoot() {libraryRoot})
        End Function

        Private Shared Function CreateAndLinkBufferBlock(outputBlock As ITargetBlock(Of IEnumerable(Of ILibraryRoot))) As BufferBlock(Of IEnumerable(Of ILibraryRoot))
            Dim options = New DataflowBlockOptions With {.BoundedCapacity = 1}
            Dim buffer As New BufferBlock(Of IEnumerable(Of ILibraryRoot))(options)
            buffer.LinkTo(outputBlock)
            Return buffer
        End Function

        ''' <summary>
        ''' Unlike Post, SendAsync waits until the action block has room instead of dropping the
        ''' request.
        ''' </summary>
        Public Async Function PerformForWatchersAsync(libraryRoots As IList(Of ILibraryRoot)) As Task Implements ISynchronizationPoster.PerformForWatchersAsync
            Await _syncBlockForLibraryWatchers.SendAsync(libraryRoots)
        End Function
    End Class

End Namespace
