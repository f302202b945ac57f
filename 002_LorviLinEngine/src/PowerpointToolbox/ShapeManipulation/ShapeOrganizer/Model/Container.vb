Imports System.Drawing
Imports Microsoft.Office.Core
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    ''' <summary>
    ''' The area shapes are arranged in: a shape of the slide (with its text margins when they
    ''' count), the box around the selected shapes, or the whole slide.
    ''' </summary>
    Public Class Container
        Private Const SimilarityTolerance As Single = 1

        Public ReadOnly Property Left As Single
        Public ReadOnly Property Top As Single
        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single
        Public ReadOnly Property Rotation As Single
        Public ReadOnly Property TextMarginLeft As Single
        Public ReadOnly Property TextMarginRight As Single
        Public ReadOnly Property TextMarginTop As Single
        Public ReadOnly Property TextMarginBottom As Single

        Public Sub New(left As Single, top As Single, width As Single, height As Single,
                       Optional rotation As Single = 0,
                       Optional textMarginLeft As Single = 0, Optional textMarginRight As Single = 0,
                       Optional textMarginTop As Single = 0, Optional textMarginBottom As Single = 0)
            Me.Left = left
            Me.Top = top
            Me.Width = width
            Me.Height = height
            Me.Rotation = rotation
            Me.TextMarginLeft = textMarginLeft
            Me.TextMarginRight = textMarginRight
            Me.TextMarginTop = textMarginTop
            Me.TextMarginBottom = textMarginBottom
        End Sub

        ''' <summary>
        ''' The shape's area; with useTextMargins, its text frame's margins are kept free.
        ''' </summary>
        Public Shared Function CreateContainerFromShapeSizeAndPosition(shape As MsPowerPoint.Shape, useTextMargins As Boolean) As Container
            If useTextMargins AndAlso shape.HasTextFrame = MsoTriState.msoTrue Then
                Dim frame = shape.TextFrame
                Return New Container(shape.Left, shape.Top, shape.Width, shape.Height, shape.Rotation,
                                     frame.MarginLeft, frame.MarginRight, frame.MarginTop, frame.MarginBottom)
            End If
            Return New Container(shape.Left, shape.Top, shape.Width, shape.Height, shape.Rotation)
        End Function

        ''' <summary>
        ''' The areas the selected shapes can be arranged in, smallest first: every other shape of
        ''' the slide that holds them all, the box around them (unless ignoreBoundingBox, and only
        ''' for several shapes), and the slide. Areas alike are given once.
        ''' </summary>
        Public Shared Function GetPotentialContainers(selectedShapes As List(Of MsPowerPoint.Shape), slide As MsPowerPoint.Slide,
                                                      useTextMargins As Boolean, ignoreBoundingBox As Boolean) As List(Of Container)
            Dim containers As New List(Of Container)
            If selectedShapes Is Nothing OrElse selectedShapes.Count = 0 Then Return containers
            Dim bounds = GetBounds(selectedShapes)

            For Each shape As MsPowerPoint.Shape In slide.Shapes
                If selectedShapes.Contains(shape) Then Continue For
                Dim area As New RectangleF(shape.Left, shape.Top, shape.Width, shape.Height)
                If area.Contains(bounds) Then containers.Add(CreateContainerFromShapeSizeAndPosition(shape, useTextMargins))
            Next
            If Not ignoreBoundingBox AndAlso selectedShapes.Count > 1 Then
                containers.Add(New Container(bounds.Left, bounds.Top, bounds.Width, bounds.Height))
            End If
            containers.Add(GetSlideArea(slide))

            Dim distinct As New List(Of Container)
            For Each container In containers.OrderBy(Function(c) c.Width * c.Height)
                If Not distinct.Any(Function(kept) kept.IsSimilar(container)) Then distinct.Add(container)
            Next
            Return distinct
        End Function

        ''' <summary>
        ''' The largest placeholder of the slide, less the given shape; the whole slide when it has
        ''' none.
        ''' </summary>
        Public Shared Function GetLargestContainerAmongShapesOrWorkingArea(slide As MsPowerPoint.Slide, excludedShape As MsPowerPoint.Shape) As Container
            Dim largest As MsPowerPoint.Shape = Nothing
            For Each shape As MsPowerPoint.Shape In slide.Shapes
                If shape Is excludedShape OrElse shape.Type <> MsoShapeType.msoPlaceholder Then Continue For
                If largest Is Nothing OrElse shape.Width * shape.Height > largest.Width * largest.Height Then largest = shape
            Next
            If largest Is Nothing Then Return GetSlideArea(slide)
            Return CreateContainerFromShapeSizeAndPosition(largest, False)
        End Function

        Private Shared Function GetSlideArea(slide As MsPowerPoint.Slide) As Container
            Dim pageSetup = DirectCast(slide.Parent, MsPowerPoint.Presentation).PageSetup
            Return New Container(0, 0, pageSetup.SlideWidth, pageSetup.SlideHeight)
        End Function

        Private Shared Function GetBounds(shapes As IEnumerable(Of MsPowerPoint.Shape)) As RectangleF
            Dim left = shapes.Min(Function(s) s.Left)
            Dim top = shapes.Min(Function(s) s.Top)
            Return New RectangleF(left, top, shapes.Max(Function(s) s.Left + s.Width) - left, shapes.Max(Function(s) s.Top + s.Height) - top)
        End Function

        ''' <summary>
        ''' Same place and size, within a point.
        ''' </summary>
        Public Function IsSimilar(other As Container) As Boolean
            Return other IsNot Nothing AndAlso
                   Math.Abs(Left - other.Left) < SimilarityTolerance AndAlso Math.Abs(Top - other.Top) < SimilarityTolerance AndAlso
                   Math.Abs(Width - other.Width) < SimilarityTolerance AndAlso Math.Abs(Height - other.Height) < SimilarityTolerance
        End Function

        Public Function GetRectangleWithRotation() As RectangleWithRotation
            Return New RectangleWithRotation(Rotation, New RectangleF(Left, Top, Width, Height))
        End Function
    End Class
End Namespace
