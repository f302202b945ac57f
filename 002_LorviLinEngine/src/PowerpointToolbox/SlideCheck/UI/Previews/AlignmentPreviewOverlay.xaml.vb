' Shows a temporary window over the slide pane that previews an alignment: the shapes' outlines,
' plus one reference line per target position. Show collects slide, line and shape rectangles in
' slide points, converts them together to WPF pixels, and then splits the results back apart by
' position. That means the list order built by GetRectanglesToConvert and the slicing in Show must
' stay in step. The converted slide rectangle sets the window bounds, and each outline is placed
' by margins relative to those bounds.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools

Namespace PowerpointToolbox.SlideCheck.UI.Previews
<Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public Class AlignmentPreviewOverlay
    Inherits OverlayWindowBase

    ''' <summary>
    ''' Pixel gap kept at both ends of every reference line.
    ''' </summary>
    Private Const SlideMargin As Integer = 10

    ''' <summary>
    ''' Set once in the constructor; CreateLines uses it to choose between horizontal and vertical
    ''' lines.
    ''' </summary>
    Private ReadOnly Property AlignmentType As AlignmentType

    Public Sub New(alignmentType As AlignmentType)
        ' cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.AlignmentType = alignmentType
    End Sub


    Friend Overloads Sub Show(alignedShapes As List(Of IShapeFromSlide), shapesToAlign As List(Of IShapeFromSlide), linesPosition As List(Of Single), presentationAdapter As PresentationAdapter)
        Dim presentation = presentationAdapter.Presentation

        Dim rectanglesToConvert = GetRectanglesToConvert(linesPosition, alignedShapes, shapesToAlign).ToList()
        ' Rotation 0 is passed for every rectangle; if the conversion yields Nothing, the
        ' null-conditional chain yields Nothing and the overlay is never shown.
        Dim rectangles = PointsToWpfPixelsConverter.CheckWindowAndConvert(rectanglesToConvert.Select(Function(r) New RectangleWithRotation(0.0, r)), presentation)?.Select(Function(r) r.Rectangle)?.ToList
        If rectangles Is Nothing Then
            Return
        End If


        ' Index 0 is the slide rectangle that GetRectanglesToConvert always adds first.
        Dim alignedRectangle = rectangles(0)

        Dim referenceLinesCount = linesPosition.Count
        ' Each line position was added as a zero-size rectangle, so after conversion only its
        ' corner is used as the line point.
        Dim referenceRectangles = rectangles.Skip(1).Take(referenceLinesCount).ToList()
        Dim referencePoints = referenceRectangles.Select(Function(rectangle) New PointF(rectangle.X, rectangle.Y)).ToList()
        Dim shapesRectangles = rectangles.Skip(1 + referenceLinesCount).Take(alignedShapes.Count).ToList()
        ' Except compares by value and returns distinct items, so a shape to align whose bounds
        ' equal an aligned shape's bounds, or another's, appears at most once here.
        Dim otherRectangles = rectangles.Skip(1 + referenceLinesCount).Except(shapesRectangles).ToList()


        Dim slideRectangle = presentation.GetSlidePaneRectangle()
        Dim windowRectangle = GetWindowRectangle(presentation, slideRectangle, alignedRectangle)

        ' Must run before CreateLines, which reads the window's Left, Top, Width and Height.
        SetWindowRectangle(windowRectangle)
        SetOtherRectangles(otherRectangles, windowRectangle)
        SetReferenceRectangles(shapesRectangles, windowRectangle)
        CreateLines(referencePoints)

        MyBase.Show()
    End Sub

    ''' <summary>
    ''' Only the first shape's slide is used for the slide rectangle; this throws if both shape
    ''' lists are empty.
    ''' </summary>
    Private Shared Function GetRectanglesToConvert(linesPosition As List(Of Single), referenceShapes As IList(Of IShapeFromSlide), otherShapes As IList(Of IShapeFromSlide)) As List(Of RectangleF)
        Dim rectangles As New List(Of RectangleF)()

        'Add slide rectangle to avoid being move to the center of the slide when they are close to a border
        Dim slideRectangle = referenceShapes.Union(otherShapes).First().Slide.Rectangle
        rectangles.Add(slideRectangle)

        'Avoid lines vanishing on the side of slide preview by keeping their position the same
        rectangles.AddRange(linesPosition.Select(Function(linePosition) New RectangleF(linePosition, linePosition, 0, 0)))
        rectangles.AddRange(referenceShapes.Select(Function(shape) shape.Geometry.Rectangle))
        rectangles.AddRange(otherShapes.Select(Function(shape) shape.Geometry.Rectangle))

        Return rectangles
    End Function

    Private Sub SetReferenceRectangles(referenceRectangles As List(Of RectangleF), windowRectangle As RectangleF)
        For Each referenceRectangle In referenceRectangles
            SetClippingRectangle(referenceRectangle, windowRectangle)
            AddRectangle(referenceRectangle, windowRectangle, True)
        Next
    End Sub

    Private Sub SetOtherRectangles(otherRectangles As List(Of RectangleF), windowRectangle As RectangleF)
        For Each otherRectangle In otherRectangles
            SetClippingRectangle(otherRectangle, windowRectangle)
            AddRectangle(otherRectangle, windowRectangle, False)
        Next
    End Sub


    Private Sub AddRectangle(referenceRectangle As RectangleF, slideRectangle As RectangleF, isReference As Boolean)
        Dim stroke = If(isReference, Me.FindResource("ExcelGreen"), Me.FindResource("PptRed"))
        ' Aligned shapes get a 1-pixel ExcelGreen outline; the others get a 2-pixel PptRed one.
        Dim strokeThickness = If(isReference, 1, 2)

        Dim preview As New RectangleForAlignmentPreview(CType(stroke, System.Windows.Media.Brush), Not isReference, isReference, strokeThickness)

        preview.Margin = GetSurroundingThickness(referenceRectangle, slideRectangle)

        LineGrid.Children.Add(preview)
    End Sub

    ''' <summary>
    ''' Converts the shape's bounds into margins inside the window; for example, a shape with left
    ''' 120 and right 180 in a window spanning 100 to 400 gives a left margin of 20 and a right
    ''' margin of 220.
    ''' </summary>
    Private Shared Function GetSurroundingThickness(shapeRectangle As RectangleF, windowRectangle As RectangleF) As Thickness
        Dim top = shapeRectangle.Top - windowRectangle.Top
        Dim left = shapeRectangle.Left - windowRectangle.Left
        Dim bottom = windowRectangle.Bottom - shapeRectangle.Bottom
        Dim right = windowRectangle.Right - shapeRectangle.Right
        Dim surroundingThickness = New Thickness(left, top, right, bottom)

        Return surroundingThickness
    End Function

    ''' <summary>
    ''' Adds the shape's bounds, in window-relative coordinates, to ClippingGroup, using the same
    ''' offsets as the margins set by AddRectangle.
    ''' </summary>
    Private Sub SetClippingRectangle(shapeRectangle As RectangleF, windowRectangle As RectangleF)
        Dim top = shapeRectangle.Top - windowRectangle.Top
        Dim left = shapeRectangle.Left - windowRectangle.Left

        Dim clippingRectangle As New Rect(left, top, shapeRectangle.Width, shapeRectangle.Height)

        ClippingGroup.Children.Add(New RectangleGeometry(clippingRectangle))
    End Sub

    Private Sub CreateLines(points As List(Of PointF))
        Dim lineStyle = CType(FindResource("GreenLine"), System.Windows.Style)

        For Each linePoint In points
            Dim referenceLine = New Line()
            Select Case AlignmentType
                Case AlignmentType.Top, AlignmentType.Bottom
                    referenceLine.X1 = SlideMargin
                    referenceLine.X2 = Width - SlideMargin
                    referenceLine.Y1 = linePoint.Y - Top
                    referenceLine.Y2 = linePoint.Y - Top
                Case AlignmentType.Left, AlignmentType.Right
                    referenceLine.X1 = linePoint.X - Left
                    referenceLine.X2 = linePoint.X - Left
                    referenceLine.Y1 = SlideMargin
                    referenceLine.Y2 = Height - SlideMargin
            End Select
            referenceLine.Style = lineStyle
            ReferenceLines.Children.Add(referenceLine)
        Next
    End Sub

    Private Sub SetWindowRectangle(windowRectangle As RectangleF)

        Left = windowRectangle.X
        Top = windowRectangle.Y
        Width = windowRectangle.Width
        Height = windowRectangle.Height

        ' Window-relative, so the slide geometry always starts at 0,0 and fills the whole window.
        Dim slideRectangle As New Rect(0, 0, windowRectangle.Width, windowRectangle.Height)
        SlideGeometry.Rect = slideRectangle
    End Sub
End Class
End Namespace
