' Drives the slide-check pane: it owns the message area, switches between the main warning list
' and a detail view, and runs the presentation check behind a resettable task monitor whose
' command is exposed as CheckPresentationCommand. A check first forces library synchronization
' when the presentation contains library items, then waits briefly for the PowerPoint engine. It
' then runs the processor inside InvokeWithEngine, logs outdated-item counts and pushes the
' warnings into MainViewModel. COM failures during a check are logged and shown in the message
' area rather than propagated.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class PaneViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase
        Implements IInvalidComObjectHandler

        Private ReadOnly _cancellationToken As CancellationToken
        Public ReadOnly Property CheckTaskMonitor As ResetableTaskMonitor(Of Task(Of Boolean))
        Public Property MainViewModel As MainViewModel
        Public Property DetailViewModel As DetailViewModel
        Public ReadOnly Property CheckPresentationCommand As System.Windows.Input.ICommand
        Public ReadOnly Property MessageAreaViewModel As New MessageAreaViewModel()

        ''' <summary>
        ''' Mirrors the processor's shared CurrentAction. UpdateLoadingMessage raises a change
        ''' notification each time the processor reports a new action.
        ''' </summary>
        Public Overloads ReadOnly Property LoadingMessage As String
            Get
                Return SlideCheckProcessor.CurrentAction
            End Get
        End Property

        Private _isMainView As Boolean = True

        ''' <summary>
        ''' The setter also notifies DetailViewModel, so bindings re-read the detail model stored
        ''' just before the view switch.
        ''' </summary>
        Public Overloads Property IsMainView As Boolean
            Get
                Return _isMainView
            End Get
            Set(value As Boolean)
                _isMainView = value
                NotifyPropertyChanged(NameOf(IsMainView))
                NotifyPropertyChanged(NameOf(DetailViewModel))
            End Set
        End Property

        Public Sub New(cancellationToken As CancellationToken)
            ' Subscribing first means loading-message updates reach this pane from the very first
            ' check.
            AddHandler SlideCheckProcessor.CurrentActionChanged, AddressOf UpdateLoadingMessage
            _cancellationToken = cancellationToken

            ' The monitor runs CheckPresentationAndRefreshUIAsync on demand, and its Command is
            ' the single entry point the pane and MainViewModel use to start a check.
            _CheckTaskMonitor = TaskMonitorFactory.BuildResetable(Of Task(Of Boolean))(AddressOf CheckPresentationAndRefreshUIAsync, Nothing, Nothing, Nothing, _cancellationToken)
            _CheckPresentationCommand = CheckTaskMonitor.Command

            EnsureSharePointLibraryConnection()

            ' The first callback stores the detail model before flipping IsMainView, so the
            ' DetailViewModel notification raised by that setter sees the new value. The second
            ' callback returns to the list.
            MainViewModel = New MainViewModel(Sub(detail)
                                                  Me.DetailViewModel = detail
                                                  IsMainView = False
                                              End Sub, Sub() IsMainView = True, CheckPresentationCommand, Me)
        End Sub

        ''' <summary>
        ''' A single-fix click gets an ErrorMessageException that its caller must surface. Otherwise
        ''' only a failure message is posted to the message area.
        ''' </summary>
        Public Sub HandleInvalidComObjectException(userClickedOnSingleFix As Boolean) Implements IInvalidComObjectHandler.HandleInvalidComObjectException
            If userClickedOnSingleFix Then
                Throw New Common.Exceptions.ErrorMessageException(Common.Language.Messages.PowerPoint.SlideCheck.InvalidComObject)
            Else
                MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.SlideCheck.InvalidComObject, MessageType.Failure, Nothing)
            End If
        End Sub

        Private Sub EnsureSharePointLibraryConnection()
            ' Connect automatically on launching the pane.
            NinjectHelpers.NinjectKernel.Get(Of ILibraryRootsController)().ConnectToSharePoint(ReasonType.SlideCheckActivation)
        End Sub

        Private Sub UpdateLoadingMessage()
            NotifyPropertyChanged(NameOf(LoadingMessage))
        End Sub

        ''' <summary>
        ''' On a COM error this reports through the message area and returns without touching the
        ''' current warning list.
        ''' </summary>
        Private Sub CheckPresentationAndRefresh(cancellationToken As CancellationToken)
            Dim warnings As List(Of IWarning(Of Locations.ILocation))
            Try
                Dim processor = New SlideCheckProcessor(cancellationToken)
                warnings = processor.CheckPresentation()
                LogStats(warnings)
            Catch ex As COMException
                Log.Error($"{NameOf(CheckPresentationAndRefresh)} failed with {NameOf(COMException)}", ex)
                HandleInvalidComObjectException(False)
                Return
            Catch ex As LorvilinInvalidComObjectException
                Log.Error($"{NameOf(CheckPresentationAndRefresh)} failed with {NameOf(LorvilinInvalidComObjectException)}", ex)
                HandleInvalidComObjectException(False)
                Return
            End Try

            ' The refresh sits outside the Try, so exceptions from updating the view, including
            ' cancellation, are not treated as COM errors.
            RefreshWarnings(warnings, cancellationToken)
        End Sub

        ''' <summary>
        ''' Counts only the two outdated-library warning kinds and tracks each kind only when its
        ''' count is non-zero. For example, 3 outdated slides and no outdated shapes record a single
        ''' tracked action with count 3.
        ''' </summary>
        Private Shared Sub LogStats(warnings As List(Of IWarning(Of Locations.ILocation)))
            Dim countLibraryShapeOutdatedWarnings = warnings.OfType(Of LibraryShapeOutdatedWarning)().Count()
            Dim countLibrarySlideV2OutdatedWarnings = warnings.OfType(Of LibrarySlideV2OutdatedWarning).Cast(Of LibrarySlideV2OutdatedWarning)().ToList().Count

            If countLibrarySlideV2OutdatedWarnings > 0 Then StatsTracker.TrackRepeatedActions(LorviLinActions.PPTDisplayOutdatedSlideWarning, countLibrarySlideV2OutdatedWarnings, Nothing)
            If countLibraryShapeOutdatedWarnings > 0 Then StatsTracker.TrackRepeatedActions(LorviLinActions.PPTDisplayOutdatedShapeWarning, countLibraryShapeOutdatedWarnings, Nothing)
        End Sub

        Private Sub RefreshWarnings(warnings As List(Of IWarning(Of Locations.ILocation)), cancellationToken As CancellationToken)
            ' Cancellation is checked before the message is hidden, so a cancelled check leaves
            ' the previous message and list visible.
            cancellationToken.ThrowIfCancellationRequested()
            MessageAreaViewModel.HideMessage()
            MainViewModel.UpdateWarnings(warnings, cancellationToken)
            IsMainView = True
        End Sub

        ''' <summary>
        ''' Always returns True, including when the engine is not ready within 500 ms, in which case
        ''' no check runs.
        ''' </summary>
        Private Async Function CheckPresentationAndRefreshUIAsync() As Task(Of Boolean)
            ' This processor has no cancellation and only supplies CheckersRepository for
            ' synchronization. The actual check builds its own processor with the pane's token.
            Dim processor = New SlideCheckProcessor(CancellationToken.None)
            If SlideCheckProcessor.PresentationContainsLibraryItems(New PresentationAdapter(Engine.PowerPoint.Application.ActivePresentation)) Then
                SlideCheckProcessor.ForceSynchronization(processor.CheckersRepository)
            End If

            ' We wait 500 ms for the engine to be ready
            Dim result = Await PowerPointEngineStateManager.WaitForEngine(500, _cancellationToken)
            If Not result Then
                Return True
            End If

            Engine.PowerPoint.InvokeWithEngine(Sub() CheckPresentationAndRefresh(_cancellationToken), SlideCheckProcessor.Checklist, _cancellationToken, "InvokeWithEngine", Nothing)

            Return True
        End Function

    End Class
End Namespace
