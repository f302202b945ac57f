Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeSnapshot
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    ''' <summary>
    ''' The arrange pane: the selected shapes of the active slide, the areas they can be arranged
    ''' in, the split over several slides, and the proposals of the organizer for the chosen area;
    ''' choosing a proposal applies it.
    ''' </summary>
    Public Class ArrangeViewModel
        Inherits NotifyPropertyChangedBase
        Implements IArrangeViewModel

        Public Shared ReadOnly SelectedBrush As Brush = Brushes.LightSteelBlue
        Public Shared ReadOnly TransparentBrush As Brush = Brushes.Transparent

        Private Const SolutionIconSize As Double = 12
        Private _shapes As List(Of MsPowerPoint.Shape)
        Private _slide As MsPowerPoint.Slide
        Private _presentation As MsPowerPoint.Presentation
        Private _application As MsPowerPoint.Application

        Public ReadOnly Property SelectionChangeListener As SelectionChangeListener Implements IArrangeViewModel.SelectionChangeListener
        Public Property ReloadSelectionOnRefresh As Boolean = True Implements IArrangeViewModel.ReloadSelectionOnRefresh
        Public Property ApplyDefaultOnRefreshSolutions As Boolean Implements IArrangeViewModel.ApplyDefaultOnRefreshSolutions
        Public Property IgnoreBoundingBox As Boolean Implements IArrangeViewModel.IgnoreBoundingBox
        Public Property QuitArrange As Action Implements IArrangeViewModel.QuitArrange
        Public Property StatWhenApplyingSolution As LorviLinActions = LorviLinActions.PPTArrange Implements IArrangeViewModel.StatWhenApplyingSolution
        Public Property OnTargetPresentationWasClosed As Action Implements IArrangeViewModel.OnTargetPresentationWasClosed
        Public Property CanSelectSize As Boolean Implements IArrangeViewModel.CanSelectSize
        Public Property ArrangeInSelectedShape As Boolean Implements IArrangeViewModel.ArrangeInSelectedShape

        Public ReadOnly Property AdvancedSettings As AdvancedSettingsViewModel
        Public ReadOnly Property Areas As AreasViewModel
        Public ReadOnly Property Split As SplitViewModel
        Public ReadOnly Property Solutions As New ObservableCollection(Of SolutionViewModel)
        Public Property SelectedSolutionViewModel As SolutionViewModel

        Public Sub New(selectionChangeListener As SelectionChangeListener)
            Me.SelectionChangeListener = selectionChangeListener
            AdvancedSettings = New AdvancedSettingsViewModel(Sub() SelectedSolutionViewModel?.ApplySolution(), AddressOf TriggerAutoRefresh)
            Areas = New AreasViewModel(AdvancedSettings, AddressOf RefreshSolutions, selectionChangeListener)
            Split = New SplitViewModel(AddressOf RefreshAreasAndSolutions)
        End Sub

        ''' <summary>
        ''' The shapes selected in the active window, Nothing when no shape is selected.
        ''' </summary>
        Public Function GetSelectedShapes() As MsPowerPoint.ShapeRange
            Dim selection = Engine.PowerPoint.Application.ActiveWindow.Selection
            If selection.Type <> MsPowerPoint.PpSelectionType.ppSelectionShapes Then Return Nothing
            Return selection.ShapeRange
        End Function

        Public Sub Reset() Implements IArrangeViewModel.Reset
            _shapes = Nothing
            SelectedSolutionViewModel = Nothing
            Solutions.Clear()
        End Sub

        Public Sub TriggerAutoRefresh() Implements IArrangeViewModel.TriggerAutoRefresh
            If ReloadSelectionOnRefresh OrElse _shapes Is Nothing Then
                Dim range = GetSelectedShapes()
                If range Is Nothing OrElse range.Count = 0 Then
                    Reset()
                    Return
                End If
                SetShapes(range.Cast(Of MsPowerPoint.Shape)().ToList())
            End If
            RefreshAreasAndSolutions()
        End Sub

        Private Sub SetShapes(shapes As List(Of MsPowerPoint.Shape))
            _shapes = shapes
            _slide = DirectCast(shapes(0).Parent, MsPowerPoint.Slide)
            _presentation = DirectCast(_slide.Parent, MsPowerPoint.Presentation)
        End Sub

        Private Sub RefreshAreasAndSolutions()
            If _shapes Is Nothing Then Return
            Areas.RefreshContainerListAndSelect(_shapes, _slide, _presentation, IgnoreBoundingBox)
            Split.RefreshSplitOptions(_shapes.Count, _shapes.Count)
            RefreshSolutions()
        End Sub

        Private Sub RefreshSolutions()
            If _shapes Is Nothing Then Return
            ShowSolutions(Areas.SelectedArea?.Container)
        End Sub

        Private Sub ShowSolutions(container As Container)
            Dim perSlide = If(Split.SplitActivated, Math.Max(1, Split.SelectedShapesPerSlide), _shapes.Count)
            Dim organizer = New OrganizerFactory(_slide, Sub() SelectionChangeListener.IgnoreNextSelectionChange()).GetOrganizer(Split.SplitActivated, perSlide)
            Dim ratio = _presentation.PageSetup.SlideHeight / _presentation.PageSetup.SlideWidth
            Dim numberOfSlides = CInt(Math.Ceiling(_shapes.Count / perSlide))
            Solutions.Clear()
            For Each solution In organizer.ComputeSolutions(_shapes, container, AdvancedSettings.MarginMode)
                Solutions.Add(New SolutionViewModel(solution, ratio, SolutionIconSize, numberOfSlides, AdvancedSettings))
            Next
            If ApplyDefaultOnRefreshSolutions Then SelectAndApplySolution(DefaultSolution())
        End Sub

        ''' <summary>
        ''' The best proposal: the first after the original layout.
        ''' </summary>
        Private Function DefaultSolution() As SolutionViewModel
            Return Solutions.FirstOrDefault(Function(s) s.Solution.Type <> SolutionType.Original)
        End Function

        Public Sub SelectAndApplySolution(solution As SolutionViewModel)
            SelectedSolutionViewModel = solution
            NotifyPropertyChanged(NameOf(SelectedSolutionViewModel))
            If solution Is Nothing Then Return
            solution.ApplySolution()
            StatsTracker.TrackSingleAction(StatWhenApplyingSolution)
        End Sub

        ''' <summary>
        ''' Proposals for the shapes in the given place (the place of a shape being replaced), or
        ''' in the areas around them; the best one is applied.
        ''' </summary>
        Public Sub ComputeAllSolutionsAndApplyDefaultOne(shapes As List(Of MsPowerPoint.Shape), Optional targetContainerSizeAndPosition As ShapeSizeAndPosition = Nothing) Implements IArrangeViewModel.ComputeAllSolutionsAndApplyDefaultOne
            If shapes Is Nothing OrElse shapes.Count = 0 Then Return
            SetShapes(shapes)
            If targetContainerSizeAndPosition Is Nothing Then
                Areas.RefreshContainerListAndSelect(_shapes, _slide, _presentation, IgnoreBoundingBox)
                ShowSolutions(Areas.SelectedArea?.Container)
            Else
                With targetContainerSizeAndPosition
                    ShowSolutions(New Container(.Left, .Top, .Width, .Height))
                End With
            End If
            SelectAndApplySolution(DefaultSolution())
        End Sub

        Public Sub ShowPreview(rectangle As RectangleWithRotation)
            Dim ignored As Boolean
            Call New MultiRectanglePreview().Show(New List(Of RectangleWithRotation) From {rectangle}, _presentation, ignored)
        End Sub

        Public Sub AddHandlers() Implements IArrangeViewModel.AddHandlers
            If _application IsNot Nothing Then Return
            _application = Engine.PowerPoint.Application
            AddHandler _application.PresentationClose, AddressOf OnPresentationClose
        End Sub

        Public Sub RemoveHandlers() Implements IArrangeViewModel.RemoveHandlers
            If _application Is Nothing Then Return
            RemoveHandler _application.PresentationClose, AddressOf OnPresentationClose
            _application = Nothing
        End Sub

        Private Sub OnPresentationClose(presentation As MsPowerPoint.Presentation)
            If presentation IsNot _presentation Then Return
            Reset()
            OnTargetPresentationWasClosed?.Invoke()
        End Sub
    End Class
End Namespace
