' Runs screenshot requests one at a time through an offscreen browser page. Each capture call
' starts the browser and queues its payload with a completion source. It then starts a single
' drain loop that runs queued commands in order. Messages from the page go either to the page-load
' signal or to the command that is running. A failed or timed-out command makes the page reload
' before the next command runs, and the offset point each command returns is passed to the next
' one.
Imports System.Collections.Concurrent
Imports System.Drawing
Imports System.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.PowerBiV2.Command
Imports LorviLin.Engine.JstoV2.Screenshot.Interface
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBiV2.Service
    Friend Class ScreenshotService
        Implements IScreenshotService

        Private ReadOnly _browser As IOffscreenBrowser

        ''' <summary>
        ''' Replaced on each reload and completed by the page's PAGE_LOAD message; commands read it
        ''' through a lambda, so they always await the current instance rather than the one from
        ''' construction.
        ''' </summary>
        Private _pageLoadedTaskSource As TaskCompletionSource(Of Object)
        Private Shared ReadOnly DefaultSize As New Size(100, 100)
        Private Shared ReadOnly ScreenshotUrl As String = "https://lorvilin-jsto/screenshot"
        Private ReadOnly _taskQueue As ConcurrentQueue(Of Entry) = New ConcurrentQueue(Of Entry)()
        Private ReadOnly _locker As New Object()
        ''' <summary>
        ''' Guarded by _locker so that only one FlushAsync loop drains the queue at a time.
        ''' </summary>
        Private _isExecuting As Boolean = False

        Private _current As ScreenshotCommand
        Private _offset As Point

        Public Sub New(offscreenBrowser As IOffscreenBrowser)
            _browser = offscreenBrowser
            _pageLoadedTaskSource = New TaskCompletionSource(Of Object)()
        End Sub

        Public Sub InvalidateReport(reportId As String) Implements IScreenshotService.InvalidateReport
            If Not _browser.Ready Then Return
            _browser.ExecuteJavaScript($"shouldReload(""{reportId}"")")
        End Sub

        Private Structure Entry
            Public ReadOnly Params As ScreenshotPayload
            Public ReadOnly Tcs As TaskCompletionSource(Of ScreenshotResult)
            Public ReadOnly Token As CancellationToken

            Public Sub New(paramsArg As ScreenshotPayload, tcsArg As TaskCompletionSource(Of ScreenshotResult),
                           tokenArg As CancellationToken)
                Params = paramsArg
                Tcs = tcsArg
                Token = tokenArg
            End Sub
        End Structure

        Public Async Function CaptureVisualAsync(params As ScreenshotPayload,
                                                 token As CancellationToken) As Task(Of ScreenshotResult) Implements _
            IScreenshotService.CaptureVisualAsync
            Await _browser.StartAsync(ScreenshotUrl, DefaultSize, AddressOf HandleJavaScriptActionAsync)

            Dim tcs As New TaskCompletionSource(Of ScreenshotResult)
            _taskQueue.Enqueue(New Entry(params, tcs, token))

            ' The flush is not awaited; the caller waits only on its own completion source, which
            ' RunCommandAsync completes with a result or an exception.
            TaskExtensions2.FireAndForget(FlushAsync(), Nothing)

            Return Await tcs.Task
        End Function

        Private Async Function HandleJavaScriptActionAsync(action As JavaScriptActionDto) As Task(Of Object)
            Dim type As String = action.Type
            Select Case type
                Case "@screenshot/PAGE_LOAD"
                    _pageLoadedTaskSource.SetResult(Nothing)
                    Return Nothing
            End Select

            ' All other action types are handed to the command that is currently running.
            Return Await (_current?.ActionHandler(action))
        End Function

        Private Async Function RunCommandAsync(entry As Entry) As Task(Of Boolean)
            ' A linked source lets the timeout path cancel the command's work as well as honouring
            ' the caller's token.
            Dim cts = CancellationTokenSource.CreateLinkedTokenSource(entry.Token)
            Try
                ' An entry cancelled while it was queued fails here before any command is built;
                ' it still returns False, so a reload follows.
                entry.Token.ThrowIfCancellationRequested()
                _current = New ScreenshotCommand(_browser, entry.Params, _offset, Function() _pageLoadedTaskSource.Task)
                Dim result As (screenshotResult As ScreenshotResult, point As Point) =
                        Await _current.RunAsync(cts.Token).TimeoutAfterAsync(
                            TimeSpan.FromSeconds(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.
                                    PowerBITimeout))
                ' The offset returned by this command becomes the starting offset for the next
                ' one.
                _offset = result.point
                entry.Tcs.SetResult(result.screenshotResult)
                Return True
            Catch timeout As TimeoutException
                cts.Cancel()
                entry.Tcs.SetException(timeout)
                Return False
            Catch ex As Exception
                entry.Tcs.SetException(ex)
                Return False
            Finally
                ' Cleared so that page messages arriving between commands are not routed to a
                ' finished command.
                _current = Nothing
            End Try
        End Function

        Private Async Function FlushAsync() As Task
            SyncLock _locker
                If _isExecuting Then
                    Return
                End If

                _isExecuting = True
            End SyncLock

            Dim entry = New Entry()

            Try
                ' After each failed entry, the page is reloaded and PAGE_LOAD is awaited before
                ' the next entry is dequeued.
                While _taskQueue.TryDequeue(entry)
                    Dim result = Await RunCommandAsync(entry)
                    If Not result Then
                        Await ReloadAsync()
                    End If
                End While
            Finally
                SyncLock _locker
                    _isExecuting = False
                End SyncLock
            End Try

            ' This re-check catches entries enqueued after the loop's last TryDequeue, whose own
            ' FlushAsync returned early because _isExecuting was still True.
            If Not _taskQueue.IsEmpty Then
                Await FlushAsync()
            End If
        End Function

        Public Async Function ReloadAsync() As Task Implements IScreenshotService.ReloadAsync
            If Not _browser.Ready Then Return

            Log.Info("Reloading screenshot process")
            ' The new source is created before Reload, so the reloaded page's PAGE_LOAD completes
            ' it instead of the already-completed old one.
            _pageLoadedTaskSource = New TaskCompletionSource(Of Object)()
            _browser.Reload()

            Await _pageLoadedTaskSource.Task
        End Function
    End Class
End Namespace
