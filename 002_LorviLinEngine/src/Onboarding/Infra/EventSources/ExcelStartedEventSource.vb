' Raises ExcelStarted for onboarding once Excel has a workbook to show. Initialize dispatches
' straight away when a workbook is already open; otherwise it subscribes to the application's
' NewWorkbook and WorkbookOpen events. An opened workbook dispatches synchronously and then
' unsubscribes both handlers. A new workbook starts a fire-and-forget wait of the configured delay
' and then passes the dispatch to the thread dispatcher.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Common.Event
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Async

Namespace Onboarding.Infra.EventSources
    Partial Public Class ExcelStartedEventSource
        Implements IEventSource

        Private ReadOnly _application As MsExcel.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher
        Private ReadOnly _threadDispatcher As IThreadDispatcher
        ''' <summary>
        ''' Used only on the new-workbook path. Despite its name it is a TimeSpan, so its length
        ''' depends entirely on how the caller built it.
        ''' </summary>
        Private ReadOnly _millisecondsDelay As TimeSpan

        Public Sub New(application As MsExcel.Application, eventDispatcher As IEventDispatcher, threadDispatcher As IThreadDispatcher, millisecondsDelay As TimeSpan)
            _application = application
            _eventDispatcher = eventDispatcher
            _threadDispatcher = threadDispatcher
            _millisecondsDelay = millisecondsDelay
        End Sub

        Private Sub OnNewWorkbookOpenDispatchEvent(wb As MsExcel.Workbook)
            ' The delayed task is not awaited, so the Excel event handler returns at once while
            ' the wait runs in the background.
            Me.DispatchDelayedEventAsync().FireAndForget()
        End Sub

        Private Sub OnWorkbookPresentDispatchEvent(workbook As MsExcel.Workbook)
            Me.DispatchEvent()
            Me.RemoveHandlers()
        End Sub

        Private Sub DispatchEvent()
            _eventDispatcher.Dispatch(New ExcelStarted())
        End Sub

        Private Async Function DispatchDelayedEventAsync() As Task
            Await Task.Delay(_millisecondsDelay)
            ' Code after the Await may resume on a different thread, so DispatchEvent is handed to
            ' the thread dispatcher rather than called directly.
            _threadDispatcher.Dispatch(AddressOf DispatchEvent)
        End Function
    
        ''' <summary>
        ''' Dispatches at once when a workbook is already open, otherwise on the first workbook
        ''' created or opened (after the delay, so Excel has finished showing it).
        ''' </summary>
        Public Sub Initialize() Implements IEventSource.Initialize
            If _application.Workbooks.Count > 0 Then
                DispatchEvent()
                Return
            End If
            AddHandler _application.NewWorkbook, AddressOf OnNewWorkbookOpenDispatchEvent
            AddHandler _application.WorkbookOpen, AddressOf OnWorkbookPresentDispatchEvent
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _application.NewWorkbook, AddressOf OnNewWorkbookOpenDispatchEvent
            RemoveHandler _application.WorkbookOpen, AddressOf OnWorkbookPresentDispatchEvent
        End Sub
End Class
End Namespace
