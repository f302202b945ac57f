Imports System.Reflection
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.PowerPoint.Shape
<Obfuscation(Exclude:=True, Feature:="default")>
<SerializedInAttribute("StoredContentDeserializer", Method.Factory, "Library cache")>
Friend Class PowerpointStoredShape
        Inherits StoredItem
    Implements IPowerpointStoredShape

    Public Sub New()
    End Sub

    Public Sub New(shapeID As Integer, slideID As Integer, name As String, text As String, creator As String, lastModificationDate As Date, thumbnailFileNameWithoutExtension As String, thumbnail() As Byte, tags As Tags)
        ' Assigns a new GUID id; the creator becomes the last editor.
        Me.New(shapeID, slideID, System.Guid.NewGuid.ToString, name, text, creator, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
    End Sub

    Public Sub New(shapeID As Integer, slideID As Integer, id As String, name As String, text As String, lastEditor As String, lastModificationDate As Date, thumbnailFileNameWithoutExtension As String, thumbnail() As Byte, tags As Tags)
        MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
        Me.ShapeID = shapeID
        Me.SlideID = slideID
    End Sub

        Public Function GetShape(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Microsoft.Office.Interop.PowerPoint.Shape Implements IPowerpointStoredShape.GetShape
            ' Single throws if the slide has no shape with this ShapeID.
            Return slide.ShapeList.Single(Function(s) s.Id = ShapeID)
        End Function

        Public Function GetSlide(presentation As Presentation) As Microsoft.Office.Interop.PowerPoint.Slide Implements IPowerpointStoredShape.GetSlide
            With presentation.Slides
                ' Looks the slide up by SlideID rather than position, so it is still found after
                ' slides are reordered.
                Return .FindBySlideID(SlideID)
            End With
        End Function

        Public Property ShapeID As Integer Implements IPowerpointStoredShape.ShapeID
        Public Property SlideID As Integer Implements IPowerpointStoredShape.SlideID

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                ' Every stored shape is tracked as a text-shape insert, whatever its type.
                Return LorviLinActions.LibInsertShape
            End Get
        End Property
    End Class
End Namespace
