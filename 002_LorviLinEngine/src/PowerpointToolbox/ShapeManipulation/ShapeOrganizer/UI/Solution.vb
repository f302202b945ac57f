' Two view models for laying out shapes in PowerPoint. SolutionViewModel wraps one ISolution for
' display, and ApplySolution applies it using the shared advanced settings. SplitViewModel holds
' the choice of whether to split shapes across slides and how many go on each slide. Its setters
' call back into the owner through a refresh action. That action may call RefreshSplitOptions, and
' a flag blocks that call so the options do not reset the user's choice while it is being applied.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Class SolutionViewModel
        Private ReadOnly _advancedSettingsViewModel As AdvancedSettingsViewModel

        Public ReadOnly Property Solution As ISolution
        Public ReadOnly Property Shapes As IEnumerable(Of SolutionShape)
        Public ReadOnly Property ThumbnailHeight As Double
        Public ReadOnly Property NeedSplit As Boolean
        Public ReadOnly Property NumberOfSlides As String

        Public ReadOnly Property Lines As Integer
            Get
                Return Solution.GetLineCount
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return Solution.GetColumnCount
            End Get
        End Property

        Public Sub New(ByVal solution As ISolution, ratio As Double, iconSize As Double, numberOfSlides As Integer, advancedSettingsViewModel As AdvancedSettingsViewModel)
            _advancedSettingsViewModel = advancedSettingsViewModel

            Me._Solution = solution
            Me._NeedSplit = numberOfSlides > 1
            ' Label for the slide count, for example 3 slides gives "×3".
            Me._NumberOfSlides = String.Format("×{0}", numberOfSlides)
            ' Derived from a base of 90; for example, a ratio of 0.5 gives a thumbnail height of
            ' 45.
            Me._ThumbnailHeight = 90 * ratio
            ' One placeholder per shape in the solution, all with the same icon size. Select is
            ' deferred, so each enumeration builds new SolutionShape instances.
            Me._Shapes = Enumerable.Range(1, solution.NumberOfShapes).Select(Function(i) New SolutionShape(iconSize))
        End Sub

        Public Sub ApplySolution()
            ' Passes the inverse of AlignShapeTopLeft along with the margin mode from the shared
            ' settings. The undo entry is started only after Apply returns.
            Solution.Apply(Not _advancedSettingsViewModel.AlignShapeTopLeft, _advancedSettingsViewModel.MarginMode)
            PowerPointEngineStateManager.StartUndoEntry()
        End Sub

    End Class

    Public Class SplitViewModel
        Inherits LorviLin.Common.Wpf.NotifyPropertyChangedBase

        ''' <summary>
        ''' Supplied by the owner; it recomputes areas and solutions and may call
        ''' RefreshSplitOptions in turn.
        ''' </summary>
        Private ReadOnly _refreshAreasAndSolutionsAction As Action

        Private _splitActivated As Boolean
        Private _selectedShapesPerSlide As Integer
        Private _splitOptionsEnabled As Boolean
        ''' <summary>
        ''' Set only while the refresh action runs from a setter, so RefreshSplitOptions returns
        ''' without overwriting the values just chosen.
        ''' </summary>
        Private _doNotRefreshOptions As Boolean

        Public Property PossibleShapesPerSlide As ObjectModel.ObservableCollection(Of Integer)

        Public Property CanFitOnOneSlide As Boolean
        Public Property SplitOptionsEnabled As Boolean
            Get
                Return _splitOptionsEnabled
            End Get
            Set(value As Boolean)
                If _splitOptionsEnabled = value Then Return
                _splitOptionsEnabled = value
                NotifyPropertyChanged("SplitOptionsEnabled")
            End Set
        End Property

        Public Property SplitActivated As Boolean
            Get
                Return _splitActivated
            End Get
            Set(value As Boolean)
                If _splitActivated = value Then Return
                _splitActivated = value
                RefreshAreasAndSolutionsButNotSplitOptions()
                NotifyPropertyChanged("SplitActivated")
            End Set
        End Property

        Public Property SelectedShapesPerSlide As Integer
            Get
                Return _selectedShapesPerSlide
            End Get
            Set(value As Integer)
                ' Refreshes only when the value changes, but raises the change notification every
                ' time.
                If Not _selectedShapesPerSlide = value Then
                    _selectedShapesPerSlide = value
                    RefreshAreasAndSolutionsButNotSplitOptions()
                End If
                NotifyPropertyChanged("SelectedShapesPerSlide")
            End Set
        End Property


        Public Sub New(refreshAreasAndSolutionsAction As Action)
            _refreshAreasAndSolutionsAction = refreshAreasAndSolutionsAction
            PossibleShapesPerSlide = New ObjectModel.ObservableCollection(Of Integer)
        End Sub

        Public Sub RefreshSplitOptions(maxNumberOfShapesPerSlide As Integer, totalNumberOfShapes As Integer)
            ' Skipped when the call comes from a refresh triggered by SplitActivated or
            ' SelectedShapesPerSlide.
            If _doNotRefreshOptions Then Return

            RefreshPossibleShapesPerSlide(maxNumberOfShapesPerSlide, totalNumberOfShapes)
            SplitOptionsEnabled = True
            If (maxNumberOfShapesPerSlide < totalNumberOfShapes) Then
                ' Writes the backing fields directly, so the setters do not start another refresh;
                ' the notifications are raised together below.
                _splitActivated = True
                CanFitOnOneSlide = False
            Else
                _splitActivated = False
                CanFitOnOneSlide = True
            End If
            ' Defaults the selection to the largest allowed count. For example, a maximum of 3
            ' with 7 shapes gives 3 and turns the split on.
            _selectedShapesPerSlide = PossibleShapesPerSlide.First
            NotifyPropertiesChanged("SplitActivated", "SelectedShapesPerSlide", "CanFitOnOneSlide")
        End Sub

        Private Sub RefreshPossibleShapesPerSlide(maxNumberOfShapesPerSlide As Integer, totalNumberOfShapes As Integer)
            ' If all shapes fit on one slide, the list is capped at one fewer. For example, a
            ' maximum of 5 with 5 shapes gives 4, 3, 2, 1.
            If maxNumberOfShapesPerSlide = totalNumberOfShapes Then
                maxNumberOfShapesPerSlide = maxNumberOfShapesPerSlide - 1
            End If

            ' The list is rebuilt only when its first (largest) entry differs from the new
            ' maximum.
            If Not PossibleShapesPerSlide.FirstOrDefault() = maxNumberOfShapesPerSlide Then
                Dim numberOfShapes = maxNumberOfShapesPerSlide - 1 + 1
                PossibleShapesPerSlide.Clear()
                For Each i In Enumerable.Range(1, numberOfShapes).Reverse
                    PossibleShapesPerSlide.Add(i)
                Next
            End If
        End Sub

        Private Sub RefreshAreasAndSolutionsButNotSplitOptions()
            ' The flag is cleared in Finally, so an exception in the action cannot leave
            ' RefreshSplitOptions permanently disabled.
            _doNotRefreshOptions = True
            Try
                _refreshAreasAndSolutionsAction.Invoke()
            Finally
                _doNotRefreshOptions = False
            End Try
        End Sub

    End Class

End Namespace
