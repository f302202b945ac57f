' Blocks an async caller until the library monitor stops synchronizing or uploading, and copies
' the monitor's current action text into a status display while it waits. WaitAsync sets a shared
' flag, subscribes Handle to the monitor's PropertyChanged event, and unsubscribes in Finally.
' Handle clears the flag when the monitor turns idle. Both wait loops poll that flag every 100 ms.
' The first loop waits up to 20 seconds, and if sync is still running, the skip delegate is called
' once and polling continues until the flag clears or the user skips.
Imports System.ComponentModel
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TemplateWizard

    ''' <summary>
    ''' Waits until the library synchronization is complete,
    ''' while notifying progress.
    ''' </summary>
    Class LibrarySynchronizationListener

        ''' <summary>
        ''' Poll interval shared by both wait loops, so sync completion or a skip is noticed at most
        ''' about 100 ms late.
        ''' </summary>
        Private Const ArbitraryWaitingStepInMilliseconds As Int32 = 100

        ''' <summary>
        ''' Once sync has run for longer than 20 seconds, the user is offered the option to skip
        ''' waiting.
        ''' </summary>
        Private Shared ReadOnly TimeoutBeforeOfferingToSkipLibrarySync As TimeSpan = TimeSpan.FromSeconds(20)

        Private ReadOnly _libraryMonitor As LibrarySynchronizationMonitor

        Private ReadOnly _statusDisplay As IStatusDisplay
        Private ReadOnly _offerToSkip As SkippingDelegate

        ''' <summary>
        ''' Set to True at the start of WaitAsync and cleared only by Handle. Both wait loops read
        ''' it as their stop condition.
        ''' </summary>
        Private _isSynchronizing As Boolean

        ''' <summary>
        ''' Initialize the instance.
        ''' </summary>
        Public Sub New(libraryMonitor As LibrarySynchronizationMonitor,
                       statusDisplay As IStatusDisplay,
                       offerToSkip As SkippingDelegate)
            _libraryMonitor = libraryMonitor
            _statusDisplay = statusDisplay
            _offerToSkip = offerToSkip
        End Sub

        ''' <summary>
        ''' Runs on each monitor property change. Only a change to the idle state clears the flag.
        ''' Action text is forwarded only while sync is active, so a late action update after
        ''' completion does not overwrite the display.
        ''' </summary>
        Private Sub Handle(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case NameOf(LibrarySynchronizationMonitor.IsSynchronizingOrUploading)
                    If Not _libraryMonitor.IsSynchronizingOrUploading Then
                        _isSynchronizing = False
                    End If
                Case NameOf(LibrarySynchronizationMonitor.CurrentSynchronizationAction)
                    If _libraryMonitor.IsSynchronizingOrUploading Then
                        _statusDisplay.Details = _libraryMonitor.CurrentSynchronizationAction
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Waits for the library synchronization to be complete,
        ''' while promptting the user if he wishes to skip that step.
        ''' </summary>
        Public Async Function WaitAsync() As Task
            ' The flag is set before subscribing, so an idle notification that arrives right after
            ' subscription is not overwritten afterwards.
            _isSynchronizing = True
            AddHandler _libraryMonitor.PropertyChanged, AddressOf Handle
            Try
                ' If the monitor is already idle, the method returns at once without waiting or
                ' prompting.
                If _libraryMonitor.IsSynchronizingOrUploading Then
                    Await WaitAndPromptUserIfNeededAsync()
                End If
            Finally
                ' Removed in Finally, so the handler does not stay attached to the monitor after
                ' this call, even if waiting throws.
                RemoveHandler _libraryMonitor.PropertyChanged, AddressOf Handle
            End Try
        End Function

        Private Async Function WaitAndPromptUserIfNeededAsync() As Task

            ' Phase one waits silently. The skip offer appears only if sync outlasts the timeout.
            Await WaitUntilTimeoutAsync()
            If _isSynchronizing Then
                Await WaitForSyncUnlessSkippedAsync()
            End If
        End Function

        Private Async Function _
            WaitUntilTimeoutAsync() As Task
            Dim startTime As DateTime = DateTime.Now
            ' The elapsed time is checked before each delay, so the loop can run up to one 100 ms
            ' step past the 20 second limit.
            While _isSynchronizing AndAlso DateTime.Now - startTime <= TimeoutBeforeOfferingToSkipLibrarySync
                Await Task.Delay(ArbitraryWaitingStepInMilliseconds)
            End While
        End Function

        Private Async Function WaitForSyncUnlessSkippedAsync() As Task

            Dim skipped = False
            ' The delegate gets the status display and a callback. Calling the callback sets the
            ' local skipped flag, which the loop below sees on its next poll.
            _offerToSkip(_statusDisplay,
                         Sub() skipped = True)
            ' There is no timeout here. The loop ends only when the user skips or sync finishes.
            While Not skipped AndAlso _isSynchronizing
                Await Task.Delay(ArbitraryWaitingStepInMilliseconds)
            End While
        End Function

        Public Delegate Sub SkippingDelegate(statusDisplay As IStatusDisplay, callbackOnSkip As Action)

    End Class


End Namespace
