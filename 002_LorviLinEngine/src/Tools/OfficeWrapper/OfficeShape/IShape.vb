' Wraps an Office shape: its name, group index, info and visibility, a settable format, and string
' tags read or written by key through the default property. It can create a thumbnail, select
' itself, compare itself with a ShapeInfo, and compute crop dimensions from old ones.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerpointToolbox.Thumbnails

Namespace Tools.OfficeWrapper.OfficeShape
Public Interface IShape
    ReadOnly Property ShapeName As String

    ReadOnly Property GroupIndex As Integer

    ReadOnly Property ShapeInfo As ShapeInfo

    ReadOnly Property Visible As Boolean

    Property ShapeFormat As IShapeFormat

    Default Property Tags(key As String) As String

    Function CreateThumbnail() As String

    Sub [Select]()

    Function SameShapeAs(otherShapeInfo As ShapeInfo) As Boolean

    Function GetCropDimensions(oldCropDimensions As CropDimensions) As CropDimensions
End Interface
End Namespace
