' Wraps one slide for checking: its title, shapes, owning presentation, layout, master, a preview
' bitmap, and library edition info for the slide and for a linked slide. Focus brings the slide
' forward in the application. ApplyOnShapesAndSubShapes runs an action across the slide's shapes
' and their sub-shapes.
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Adapters
Public Interface ISlideAdapter
    ReadOnly Property Title As String
    ReadOnly Property Shapes As List(Of IShapeFromSlide) 'Ideally should returns IShapeAdapter
    ReadOnly Property Presentation As IPresentationAdapter
    ReadOnly Property Preview As Windows.Media.Imaging.BitmapImage
    ReadOnly Property IsTocSlide As Boolean
    ReadOnly Property EditionInfo As LibrarySlideInfo
    ReadOnly Property LinkedSlideEditionInfo As LibrarySlideInfo
    ReadOnly Property Index As Integer
    ReadOnly Property Rectangle As RectangleF
    ReadOnly Property Number As Integer
    ReadOnly Property CustomLayout As ICustomLayoutAdapter
    ReadOnly Property Master As IMasterAdapter
    Sub Focus()
    Sub ApplyOnShapesAndSubShapes(action As Action(Of IShapeFromSlide, IShapeFromSlide))
End Interface
End Namespace
