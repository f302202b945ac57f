' Displays an alignment preview overlay for the shapes already aligned and those still to align,
' along with guide line positions. The overlay window is held in a shared field, so at most one
' exists across all instances. Show closes any current window, even one opened by another
' instance, before creating a fresh one, and Hide on any instance closes it.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.Previews

Namespace PowerpointToolbox.SlideCheck.Focusers
Friend Class OverlayAlignmentFocuser
    Implements IFocuser

    Private Shared _alignmentWindow As AlignmentPreviewOverlay

    Private ReadOnly _alignmentType As AlignmentType
    Private ReadOnly _alreadyAlignedShapes As List(Of IShapeFromSlide)
    Private ReadOnly _shapesToAlign As List(Of IShapeFromSlide)
    Private ReadOnly _linesPosition As List(Of Single)
    Private ReadOnly _presentation As IPresentationAdapter

    Public Sub New(alignmentType As AlignmentType,
                   alreadyAlignedShapes As List(Of IShapeFromSlide),
                   shapesToAlign As List(Of IShapeFromSlide),
                   linesPositions As List(Of Single))

        Me._alignmentType = alignmentType
        Me._linesPosition = linesPositions

        Me._presentation = RetrievePresentation(shapesToAlign, alreadyAlignedShapes)

        Me._shapesToAlign = shapesToAlign
        Me._alreadyAlignedShapes = alreadyAlignedShapes
    End Sub

    Private Shared Function RetrievePresentation(shapesToAlign As List(Of IShapeFromSlide), alreadyAlignedShapes As List(Of IShapeFromSlide)) As IPresentationAdapter
        ' Prefers the first shape to align and falls back to the first already aligned one. At
        ' least one of the two lists must be non-empty, or reading Slide from Nothing throws.
        Dim firstShape As IShapeFromSlide = If(shapesToAlign.FirstOrDefault(), alreadyAlignedShapes.FirstOrDefault())

        Return firstShape.Slide.Presentation
    End Function

    Public Sub Show() Implements IFocuser.Show
        Me.Hide()

        _alignmentWindow = New AlignmentPreviewOverlay(_alignmentType)
        _alignmentWindow.Show(_alreadyAlignedShapes, _shapesToAlign, _linesPosition, _presentation)
    End Sub

    Public Sub Hide() Implements IFocuser.Hide
        _alignmentWindow?.Close()
        _alignmentWindow = Nothing
    End Sub
End Class
End Namespace
