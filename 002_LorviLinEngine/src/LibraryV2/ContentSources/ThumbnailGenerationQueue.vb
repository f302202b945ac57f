' Generates thumbnails for a queue of items one at a time on the main thread dispatcher, preparing
' the next item while the current one is generated. CancelAndRestartAsync replaces the queue,
' cancels any running flush and starts a new one. AddItems appends items and starts a flush only
' when none is running. The cancellation source field is shared state: it is set only during a
' flush, so it doubles as the running flag, and the exit event cancels through it.
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.VisualBasic.CompilerServices
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Tombstone.DynamicTombstones

Namespace LibraryV2.ContentSources
    Public Class ThumbnailGenerationQueue(Of T As IPreparable)

        Private Const Timeout = 30000

        Private ReadOnly _generateSingleThumbnailAsync As Func(Of T, Task)
        Private ReadOnly _semaphore As SemaphoreWrapper

        ''' <summary>
        ''' Non-Nothing only while FlushAsync runs; IsCompleted and the exit handler read it.
        ''' </summary>
        Private _cancelSource As CancellationTokenSource
        Private _pendingItems As Queue(Of T)

        Public Sub New(generateSingleThumbnailAsync As Func(Of T, Task))
            _generateSingleThumbnailAsync = generateSingleThumbnailAsync
            ' One slot, so only one flush runs at a time and a new flush waits until the old one
            ' releases.
            _semaphore = New SemaphoreWrapper(1, 1, Function() New TimeoutException("Generation queue is locked"))

            AddHandler Engine.PowerPoint.LorviLinExitRequired, Sub() _cancelSource?.Cancel()
        End Sub
        Private ReadOnly Property IsCompleted As Boolean
            Get
                Return _cancelSource Is Nothing
            End Get
        End Property
        Public Sub AddItems(items As IEnumerable(Of T))

            ' AddressOf binds to the queue instance current at this call.
            items.ForEach(AddressOf _pendingItems.Enqueue)

            ' A running flush's loop dequeues the new items itself, so a second flush is started
            ' only when none is active.
            If IsCompleted Then
                'Can't wait here, otherwise we are locked
                FlushOnMainThreadAsync().FireAndForget()
            End If
        End Sub
        ''' <summary>
        ''' Starts preparing the head without removing it; an empty queue yields an already
        ''' completed task.
        ''' </summary>
        Private Shared Function PrepareFirstPendingItem(items As Queue(Of T)) As Task
            If items.Any() Then
                Return items.First().PrepareAsync()
            Else
                Return Task.FromResult(False)
            End If
        End Function
        Public Async Function CancelAndRestartAsync(items As IEnumerable(Of T)) As Task

            _cancelSource?.Cancel()
            _pendingItems = New Queue(Of T)(items)
            'Restart the flush after ui priority, so the scroll is responsive, otherwise we block to many threads.
            Await FlushOnMainThreadAsync()
        End Function
        Private Async Function FlushOnMainThreadAsync() As Task
            Await Engine.Instance.MainThreadDispatcher.InvokeAsync(AddressOf FlushAsync)
        End Function
        Private Async Function FlushAsync() As Task
            Using Await _semaphore.WaitForDisposableLockAsync(Timeout)
                Using cancelSource = New CancellationTokenSource

                    ' Published so IsCompleted reports running and cancel requests reach this
                    ' flush.
                    _cancelSource = cancelSource

                    Try
                        Await FlushWithCancellationAsync(cancelSource.Token)
                    Finally
                        ' In Finally, so a failed generation still leaves the queue marked idle.
                        _cancelSource = Nothing
                    End Try
                End Using
            End Using
        End Function
        Private Async Function FlushWithCancellationAsync(cancelToken As CancellationToken) As Task

            Await PrepareFirstPendingItem(_pendingItems)

            Do While _pendingItems.Any()

                If cancelToken.IsCancellationRequested Then
                    Log.Info($"{NameOf(ThumbnailGenerationQueue(Of T))}: generation task was canceled")
                    Exit Do
                End If

                Log.Info("Generating next thumbnail")

                Dim item = _pendingItems.Dequeue()

                ' For a queue A, B, C: A is dequeued, B starts preparing while A generates, and B
                ' is awaited before the next pass dequeues it.
                Dim prepare = PrepareFirstPendingItem(_pendingItems)

                Await _generateSingleThumbnailAsync(item)

                Await prepare

                Log.Info("Finished thumbnail generation")
            Loop
        End Function
    End Class
End Namespace
