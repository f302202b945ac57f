Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.ShapeProcessing
''' <summary>
''' Arranges inserted shapes in a container with the arrange pane's organizer and the user's
''' arrange settings, and applies the best proposal to them.
''' </summary>
Public Class ArrangedShapeSolutionFinder
    Implements IArrangedShapeSolutionFinder

    Private ReadOnly _container As Container
    Private ReadOnly _organizer As IOrganizer

    Public ReadOnly Property Shapes As List(Of Shape)

    Public Sub New(shapes As List(Of Shape), container As Container, organizer As IOrganizer)
        Me.Shapes = shapes
        _container = container
        _organizer = organizer
    End Sub

    ''' <summary>
    ''' The organizer's proposals, the original layout first. The first other one is applied to
    ''' the shapes; with none, the shapes are left as they are.
    ''' </summary>
    Public Function ComputePossibleSolutions() As IEnumerable(Of ISolution) Implements IArrangedShapeSolutionFinder.ComputePossibleSolutions
        Dim settings = UserSettings.Instance.ArrangePaneSettings
        Dim solutions = _organizer.ComputeSolutions(Shapes, _container, settings.MarginMode).ToList()
        Dim best = solutions.FirstOrDefault(Function(s) s.Type <> SolutionType.Original)
        best?.Apply(Not settings.AlignShapeTopLeft, settings.MarginMode)
        Return solutions
    End Function

    ''' <summary>
    ''' Gives every shape the mean height of the shapes, each keeping its own proportions.
    ''' </summary>
    Public Shared Function HarmonizeShapesSize(shapes As List(Of Shape)) As List(Of Shape)
        If shapes.Count < 2 Then Return shapes
        Dim height = shapes.Average(Function(s) s.Height)
        For Each shape In shapes
            shape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
            shape.Height = height
        Next
        Return shapes
    End Function
End Class
End Namespace
