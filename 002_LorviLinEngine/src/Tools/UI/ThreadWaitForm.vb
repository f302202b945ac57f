Imports System.ServiceProcess
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports System.Timers

Namespace Tools.UI
Partial Friend Class ThreadWaitForm
    Implements ICancellable

    ''' <summary>
    ''' The one live instance. All shared members act on the form CreateInstance made last, and stay
    ''' Nothing until it has run.
    ''' </summary>
    Private Shared _currentInstance As ThreadWaitForm

    Private WithEvents _threadRunning As Thread
    Private WithEvents _cancelTimer As System.Timers.Timer 'Timer for force cancel (if the thread hang up)
    Private _endthreadCallback As EndThreadDelegate
    Private _cancelPressed As Boolean = False
    Private _cancelTimeOut As Integer

    Private _automaticCancelStartTime As Date?
    Private _automaticCancelTimeout As Integer

#Region "CONSTRUCTOR"
    Private Sub New(ByVal [function] As ParameterizedThreadStart)
        'Load the right translations (because they can be displayed while the main thread is working in somethread)
        Dim currentCulture = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        'Initialize the wait form
        InitializeComponent()
        'Reset the current culture
        Thread.CurrentThread.CurrentUICulture = currentCulture
        'Create the ThreadRunning
        _threadRunning = New Thread([function]) With {.Name = "Wait Form", .IsBackground = True}
        ' Reading Handle creates the window on the constructing thread, so InvokeRequired later
        ' tests against this thread.
        _Window = New WindowsAPI.ManagedWindow(Handle)
        TryCreateHandle()
    End Sub

    <DebuggerNonUserCode()>
    Private Sub TryCreateHandle()
        ' A failure here is swallowed and the form is still returned.
        Try
            Me.CreateHandle()
        Catch
            ' This does not seem to happen anymore... When no UI is currently displayed
            ' but we keep this just in case ...
        End Try
    End Sub
#End Region

#Region "Launch thread"

    Private Sub CancelPressed() Handles bCancel.Click
        Log.Info("Cancel Pressed")

        ' Once cancel is disabled, a click is only logged and changes no state.
        If _cancelDisabled Then
            Exit Sub
        End If

        _cancelPressed = True
        bCancel.Enabled = False

        ' A new timer starts only if none is running, or if the manual timeout would fire before
        ' the automatic one.
        If NeedToLaunchCancelTimer() Then
            CreateAndStartCancelTimer(_cancelTimeOut)
        End If

    End Sub

    Private Function NeedToLaunchCancelTimer() As Boolean
        'Check if we are in manually cancel mode
        If _cancelTimer Is Nothing Then Return True

        'Check if we are in automatic time out mode
        Dim automaticCancelStarted As Boolean = _automaticCancelStartTime.HasValue
        If automaticCancelStarted Then
            ' Example: automatic timeout 10000 ms started 7000 ms ago leaves 3000 ms; with a 1000
            ' ms cancel timeout a new timer starts. With 500 ms left, the automatic timer is kept.
            Dim automaticCancelElapsedTime = CInt((Date.Now - _automaticCancelStartTime.Value).TotalMilliseconds) 'Elapsed since automatic start
            Dim automaticCancelRemainingTime = _automaticCancelTimeout - automaticCancelElapsedTime 'Time remaining of automatic before cancel
            Return _cancelTimeOut < automaticCancelRemainingTime ' If the cancel require is faster should relaunch the cancel timer
        End If

        'Else do nothing
        Return False
    End Function

    Private Sub CreateAndStartCancelTimer(timeOut As Integer)
        Log.Info("Starting cancel timer")
        ' AutoReset False fires once. Assigning this WithEvents field detaches the handler from
        ' any previous timer, so only the newest one can force a stop.
        _cancelTimer = New System.Timers.Timer(timeOut) With {.AutoReset = False}
        _cancelTimer.Start()
    End Sub

    ''' <summary>
    ''' Raised on a thread-pool thread; SignalThreadEnd marshals the end work to the form's thread.
    ''' </summary>
    Private Sub ForceThreadStop() Handles _cancelTimer.Elapsed

        Dim threadToCancel = _threadRunning

        'Check if the cancel is disabled
        If _cancelDisabled Then
            Log.Info("Cancel Timer elapsed but disabled, do nothing")
            Exit Sub
        Else
            Log.Info("Cancel Timer enabled and elapsed, force thread stop")

            ' Signal first, so the callback still runs with no result and no exception. The
            ' abort's own exception is then ignored by SignalThreadEnd.
            SignalThreadEnd(Nothing, Nothing)

            threadToCancel.Abort()
        End If
    End Sub

    Friend Shared ReadOnly Property HasUserManuallyCanceled As Boolean
        Get
            ' Requires CreateInstance to have run. Reflects only the button, not a timeout.
            Return _currentInstance._cancelPressed
        End Get
    End Property

#End Region

#Region "Finish"

    Friend Shared Sub SignalThreadEnd(threadResult As Object, ex As Exception)

        ' Aborted tasks report nothing here; the forced stop has already signalled.
        If IsThreadAbortException(ex) Then 'No handle abortion exception (because we dont care about it)
            Exit Sub
        End If

        TryInvokeInTheCorrectThread(Sub() PrivateSignalThreadEnd(threadResult, ex))
    End Sub

    Private Shared Sub PrivateSignalThreadEnd(threadResult As Object, ex As Exception)
        Try
            Log.Info($"{NameOf(PrivateSignalThreadEnd)} started")

            'Stop the cancel timer
            _currentInstance._cancelTimer?.Stop()

            'Call handler like in the primate model (CLR forbid to propagate Outside the thread the thread abortion exception even the one we create...)
            Dim tmp = _currentInstance._cancelPressed  'Read cancel pressed before close form
            ' The callback is read before Close. With no callback, Finally still closes the form.
            Dim callback = _currentInstance._endthreadCallback
            If callback Is Nothing Then
                Exit Sub
            End If

            ' userCanceled is True only when the button was pressed; an automatic timeout alone
            ' passes False.
            callback(tmp, threadResult, ex)

        Finally
            'close
            _currentInstance.Close()
        End Try
    End Sub

    Private Shared Function IsThreadAbortException(ex As Exception) As Boolean
        ' Also walks InnerException, so a wrapped abort is ignored too.
        Return ex IsNot Nothing AndAlso (TypeOf ex Is ThreadAbortException OrElse IsThreadAbortException(ex.InnerException))
    End Function

    Private Shared Sub TryInvokeInTheCorrectThread(action As Action)
        Try
            ' We need to invoke the code to close the form in the correct thread
            'Because ThreadWaitForm is created in a thread but the UI thread is different
            If _currentInstance.InvokeRequired Then
                ' Invoke blocks the caller until the form's thread runs the action. Failures are
                ' logged, never rethrown.
                _currentInstance.Invoke(action)
            Else
                action()
            End If
        Catch ex As Exception
            Log.Error(String.Format("{0} failed", NameOf(TryInvokeInTheCorrectThread)), ex)
        End Try
    End Sub

#End Region

#Region "Utilities"

    Friend Shared Function CreateInstance(ByVal [function] As ParameterizedThreadStart) As ThreadWaitForm

        ' Test if the current instance is not been disposed or not created
        If _currentInstance IsNot Nothing AndAlso Not _currentInstance.IsDisposed Then
            ' A still-open instance is only logged, then replaced; shared members move to the new
            ' one.
            Log.[Error](String.Format("{0} instance was not nothing when trying to create a new instance", NameOf(ThreadWaitForm)))
        End If

        _currentInstance = New ThreadWaitForm([function])
        Return _currentInstance
    End Function

    ''' <summary>
    ''' Times are in milliseconds; automaticTimeOut 0 means no automatic stop. delay holds back the
    ''' dialog.
    ''' </summary>
    Friend Sub ShowModal(endThreadCallBack As EndThreadDelegate, param As Object(), Optional automaticTimeOut As Integer = 0, Optional cancelTimeout As Integer = 1000, Optional owner As IWin32Window = Nothing, Optional delay As Integer = 1000)

        Try
            'InvokeRequired allows to call the form method in the right thread
            'Do we still need it, when ShowModal is called, we use a thread
            If InvokeRequired Then
                'Recall with the good thread
                Invoke(New Action(Sub() ShowModal(endThreadCallBack, param, automaticTimeOut, cancelTimeout, owner, delay)))

            Else
                'Initialize form properties
                _cancelTimeOut = cancelTimeout
                ' Reset on every show, so no timer or cancel flag carries over.
                _cancelTimer = Nothing
                _cancelPressed = False
                _endthreadCallback = endThreadCallBack
                _automaticCancelTimeout = automaticTimeOut

                'Start automatic cancel timmer if necessary
                _automaticCancelStartTime = Nothing
                If automaticTimeOut > 0 Then
                    CreateAndStartCancelTimer(_automaticCancelTimeout)
                    ' Start time is taken right after the timer starts, for the remaining-time
                    ' check.
                    _automaticCancelStartTime = Date.Now
                End If

                'Start Thread function because wait form show dialog freeze the UI
                _threadRunning.Start(param)

                'Show the wait form
                'If the task   ends before the timer, we  dont open the window 
                If Not New ManualResetEvent(False).WaitOne(delay) Then
                    'If we are  in the timer, then continue just waiting
                    If Not _currentInstance.IsDisposed Then
                        ' A task that ended within the delay has already closed the form, so the
                        ' dialog is skipped.
                        _currentInstance.ShowDialogForLorviLin(owner)
                    End If
                End If
            End If
        Catch ex As Exception
            Log.Error("Exception when launching wait form", ex)
        End Try

    End Sub

    Friend Shared Sub ShowProgress(progressIsShown As Boolean)
        If _currentInstance Is Nothing Then
            'No instance. No need to try to show progress
        Else
            TryInvokeInTheCorrectThread(Sub() PrivateShowProgress(progressIsShown))
        End If
    End Sub

    Private Shared Sub PrivateShowProgress(progressIsShown As Boolean)
        If progressIsShown Then
            _currentInstance.ProgressBar.Style = ProgressBarStyle.Continuous
        Else
            _currentInstance.ProgressBar.Style = ProgressBarStyle.Marquee
        End If
    End Sub

    Friend Shared Sub SetProgress(progress As Double)
        If _currentInstance Is Nothing Then
            'No instance. No need to try to set progress
        Else
            ' Out-of-range values become 0, e.g. 150 -> 0. CInt rounds, so 42.7 -> 43.
            If progress > 100 OrElse progress < 0 Then
                progress = 0
            End If

            ' Marquee style ignores Value, so continuous style is set first.
            ShowProgress(True)

            TryInvokeInTheCorrectThread(
                Sub()
                    _currentInstance.ProgressBar.Value = CInt(progress)
                End Sub)
        End If

    End Sub

    Friend Shared Sub SetTitle(text As String)

        If _currentInstance Is Nothing Then
            'No instance. No need to try to set text
        Else
            TryInvokeInTheCorrectThread(Sub() _currentInstance.labelTitle.Text = text)
        End If

    End Sub

    Friend Shared Sub SetLabel(text As String)

        If _currentInstance Is Nothing Then
            'No instance. No need to try to set text
        Else
            TryInvokeInTheCorrectThread(Sub() _currentInstance.labelCurrentAction.Text = text)
        End If

    End Sub

    Friend Sub DisableCancel()
        TryInvokeInTheCorrectThread(
            Sub()
                Log.Info("disabling cancel")
                ' Also makes the cancel timer skip the forced stop.
                _currentInstance._cancelDisabled = True
                _currentInstance.bCancel.Enabled = False
            End Sub)
    End Sub

    Private _cancelDisabled As Boolean

    Private Sub DisableCancelICancellable() Implements ICancellable.DisableCancel
        DisableCancel()
    End Sub

    Private ReadOnly Property Window As IWin32Window Implements ICancellable.Window

    Friend Delegate Sub EndThreadDelegate(userCanceled As Boolean, result As Object, ex As Exception)
#End Region

End Class
End Namespace
