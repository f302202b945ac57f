' Code-behind and settings model for the arrange pane. The pane creates one selection listener,
' gives it to a new ArrangeViewModel and binds to that view model. While the pane is visible it
' listens for MouseEnter and keeps the listener running, so a selection change is only acted on
' when the mouse next enters the pane. SettingsViewModel keeps the pane's option values and holds
' a reference to its owning ArrangeViewModel. Each setter either calls TriggerAutoRefresh on that
' view model or reapplies the currently selected solution, and some setters raise PropertyChanged
' for binding.
Imports System.ComponentModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Class ArrangePane
        Implements IArrangePane

        Private ReadOnly _selectionChangeListener As SelectionChangeListener
        ''' <summary>
        ''' Kept in a field so the same delegate is added and removed each time monitoring is
        ''' switched.
        ''' </summary>
        Private ReadOnly _mouseEnterEventHandler As New System.Windows.Input.MouseEventHandler(AddressOf RefreshPane)

        Public Sub New()
            InitializeComponent()
            ' The listener must exist before the view model, because the view model's constructor
            ' receives it.
            _selectionChangeListener = New SelectionChangeListener()
            ViewModel = New ArrangeViewModel(_selectionChangeListener)
            DataContext = ViewModel
        End Sub

        Public ReadOnly Property ViewModel As IArrangeViewModel

        ''' <summary>
        ''' Calls should alternate between True and False, because two True calls in a row subscribe
        ''' the MouseEnter handler twice.
        ''' </summary>
        Public Sub UpdateMonitoringStatesOfHandlers(visible As Boolean) Implements IArrangePane.UpdateMonitoringStatesOfHandlers
            If visible Then
                MonitorRefreshNecessity()
            Else
                StopMonitoringRefreshNecessity()
            End If
        End Sub

        Private Sub MonitorRefreshNecessity()
            AddHandler MouseEnter, _mouseEnterEventHandler
            ViewModel.AddHandlers()
            _selectionChangeListener.StartMonitoring()
        End Sub


        Private Sub StopMonitoringRefreshNecessity()
            RemoveHandler MouseEnter, _mouseEnterEventHandler
            ViewModel.RemoveHandlers()
            _selectionChangeListener.StopMonitoring()
        End Sub

        ''' <summary>
        ''' Refresh is deferred to mouse entry and only runs when the listener flagged a change.
        ''' Clearing the flag afterwards makes later entries with the same selection do nothing.
        ''' </summary>
        Private Sub RefreshPane(sender As Object, e As System.Windows.Input.MouseEventArgs)
            If _selectionChangeListener.SelectionDidChange Then
                RefreshPane()
                _selectionChangeListener.SelectionDidChange = False
            End If
        End Sub

        ''' <summary>
        ''' Unlike the MouseEnter path, this does not check or clear the listener's flag. Reset runs
        ''' before TriggerAutoRefresh.
        ''' </summary>
        Public Sub RefreshPane() Implements IArrangePane.RefreshPane
            ViewModel.Reset()
            ViewModel.TriggerAutoRefresh()
        End Sub


    End Class

    Public Class SettingsViewModel
        Implements INotifyPropertyChanged

        Private ReadOnly _paneViewModel As ArrangeViewModel

        Public Sub New(pane As ArrangeViewModel)
            _paneViewModel = pane
            ' These defaults are written to the fields so that the setters' calls into the pane
            ' view model do not run during construction.
            _centerChecked = True
            _spreadEvenlyChecked = True
        End Sub

        Private _splitOptions As New ObjectModel.ObservableCollection(Of Integer)
        Public Property SplitOptions As ObjectModel.ObservableCollection(Of Integer)
            Get
                Return _splitOptions
            End Get
            Private Set(value As ObjectModel.ObservableCollection(Of Integer))
                _splitOptions = value
                ' RefreshSplitOptions fills the list in descending order, so this picks the
                ' largest count. An empty list gives 0.
                NumberOfShapesPerSlide = _splitOptions.FirstOrDefault
                _paneViewModel.TriggerAutoRefresh()
                OnPropertyChanged("SplitOptions")
                OnPropertyChanged("NumberOfShapesPerSlide")
            End Set
        End Property
        Private _numberOfShapesPerSlide As Integer
        Public Property NumberOfShapesPerSlide As Integer
            Get
                Return _numberOfShapesPerSlide
            End Get
            Set(value As Integer)
                _numberOfShapesPerSlide = value
                _paneViewModel.TriggerAutoRefresh()
                OnPropertyChanged("NumberOfShapesPerSlide")
            End Set
        End Property

        Private _duplicateSlidesChecked As Boolean
        Public Property DuplicateSlidesChecked As Boolean
            Get
                Return _duplicateSlidesChecked
            End Get
            Set(value As Boolean)
                _duplicateSlidesChecked = value
                _paneViewModel.TriggerAutoRefresh()
                OnPropertyChanged("DuplicateSlidesChecked")
            End Set
        End Property

        ''' <summary>
        ''' For example, with options 4,3,2,1 and the box checked, a count of 2 gives True and a
        ''' count of 4 gives False. AndAlso means Max is only evaluated when the box is checked.
        ''' </summary>
        Public ReadOnly Property DuplicateSlides As Boolean
            Get
                Return DuplicateSlidesChecked AndAlso
                    NumberOfShapesPerSlide < SplitOptions.Max
            End Get
        End Property

        Private _topLeftChecked As Boolean
        Public Property TopLeftChecked As Boolean
            Get
                Return _topLeftChecked
            End Get
            Set(value As Boolean)
                _topLeftChecked = value
                ' Unlike the split and margin settings, this only reapplies the current solution
                ' and raises no PropertyChanged.
                _paneViewModel.SelectedSolutionViewModel?.ApplySolution()
            End Set
        End Property
        Private _centerChecked As Boolean
        Public Property CenterChecked As Boolean
            Get
                Return _centerChecked
            End Get
            Set(value As Boolean)
                _centerChecked = value
                _paneViewModel.SelectedSolutionViewModel?.ApplySolution()
            End Set
        End Property
        Private _spreadEvenlyChecked As Boolean
        Public Property SpreadEvenlyChecked As Boolean
            Get
                Return _spreadEvenlyChecked
            End Get
            Set(value As Boolean)
                _spreadEvenlyChecked = value
                UpdateContainerFillMode()
            End Set
        End Property

        Private _alignWithBordersChecked As Boolean
        Public Property AlignWithBordersChecked As Boolean
            Get
                Return _alignWithBordersChecked
            End Get
            Set(value As Boolean)
                _alignWithBordersChecked = value
                UpdateContainerFillMode()
            End Set
        End Property

        Private _alignWithTextMarginsChecked As Boolean
        Public Property AlignWithTextMarginsChecked As Boolean
            Get
                Return _alignWithTextMarginsChecked
            End Get
            Set(value As Boolean)
                _alignWithTextMarginsChecked = value
                UpdateContainerFillMode()
            End Set
        End Property

        ''' <summary>
        ''' Borders take precedence over text margins. If both are checked the result is
        ''' MarginsNone, and if neither is checked it is MarginsAuto.
        ''' </summary>
        Public ReadOnly Property MarginMode As Model.ArrangeMarginModes
            Get
                If _alignWithBordersChecked Then Return Model.ArrangeMarginModes.MarginsNone
                If _alignWithTextMarginsChecked Then Return Model.ArrangeMarginModes.MarginsText
                Return Model.ArrangeMarginModes.MarginsAuto
            End Get
        End Property

        Private _splitOptionsEnabled As Boolean = True
        Public Property SplitOptionsEnabled As Boolean
            Get
                Return _splitOptionsEnabled
            End Get
            Set(value As Boolean)
                _splitOptionsEnabled = value
                OnPropertyChanged("SplitOptionsEnabled")
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the counts from the current selection, from n down to 1. For example, 4 shapes
        ''' give 4,3,2,1 with 4 selected. A Nothing selection leaves everything unchanged. The
        ''' fields are written directly, so the only auto-refresh comes from the
        ''' DuplicateSlidesChecked setter.
        ''' </summary>
        Public Sub RefreshSplitOptions()
            Dim shapeRng = _paneViewModel.GetSelectedShapes()
            If shapeRng Is Nothing Then Return
            Dim shapeList = shapeRng.ToList()
            ' An empty selection gives -1 here, so Range(1, 0) is empty and the count becomes 0.
            Dim maxSplit = shapeList.Count() - 1
            _splitOptions = Enumerable.Range(1, maxSplit + 1).Reverse.ToObservableCollection
            OnPropertyChanged("SplitOptions")
            _numberOfShapesPerSlide = _splitOptions.FirstOrDefault
            OnPropertyChanged("NumberOfShapesPerSlide")
            DuplicateSlidesChecked = False
            SplitOptionsEnabled = True
        End Sub

        Private Sub UpdateContainerFillMode()
            ' With split options disabled, the current solution is just reapplied and no refresh
            ' happens.
            If Not _splitOptionsEnabled Then
                _paneViewModel.SelectedSolutionViewModel?.ApplySolution()
                Return
            End If
            ' Captured before the refresh, so the match below is made against the solution that
            ' was selected beforehand.
            Dim selectedSolutionViewModel = _paneViewModel.SelectedSolutionViewModel
            _paneViewModel.TriggerAutoRefresh()
            ' FirstOrDefault yields Nothing when no refreshed solution is similar, and that
            ' Nothing is passed on to SelectAndApplySolution.
            Dim correspondingRefreshedSolutionVm As SolutionViewModel = _paneViewModel.Solutions.FirstOrDefault(Function(s) s.Solution.IsSimilar(selectedSolutionViewModel?.Solution))
            _paneViewModel.SelectAndApplySolution(correspondingRefreshedSolutionVm)
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Private Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
