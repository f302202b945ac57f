' A saved shape style with a settable name, a read-only full name, thumbnail bytes and image,
' shape data bytes, a team flag and a top-left position. It applies itself to a shape and inserts
' an example on a slide, returning that shape.
Imports System.Drawing
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.ShapeManipulation.Formatting
    Public Interface IShapeStyle
        Property Name As String
        ReadOnly Property FullName As String

        ReadOnly Property Thumbnail As Byte()
        ReadOnly Property ShapeData As Byte()
        ReadOnly Property ThumbnailImage As Image
        ReadOnly Property IsTeamStyle As Boolean
        ReadOnly Property Top As Single
        ReadOnly Property Left As Single
        Sub ApplyTo(shape As Shape)

        Function InsertStyleExample(slide As Slide) As Shape
    End Interface
End Namespace
