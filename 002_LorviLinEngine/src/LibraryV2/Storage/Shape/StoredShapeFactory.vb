' Captures a wrapped shape into a stored shape record. The shape's copy action is passed to the
' thumbnail creator and then to ShapeSerializer, which yields the serialized bytes and the
' detected selection type. For PowerPoint shapes those bytes go through
' PowerPointClipboardShapeFixer together with the original shape. The id, thumbnail name, editor
' and UTC time are new on each call.
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher.PowerPoint
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
Imports Microsoft.Office.Interop

Namespace LibraryV2.Storage.Shape
    Friend Class StoredShapeFactory

        Private ReadOnly Property ThumbnailCreator As IThumbnailCreator


        Friend Sub New(thumbnailCreator As IThumbnailCreator)
            Me.ThumbnailCreator = thumbnailCreator
        End Sub

        Public Function Build(wrappedShape As IShapeWrapper) As IStoredShape
            Dim id = Guid.NewGuid.ToString()
            Dim lastEditor As String = Environment.UserName
            Dim lastModificationDate As Date = Date.Now.ToUniversalTime()
            ' Unlike sheets, every shape gets a thumbnail file name, with no count limit.
            Dim thumbnailFileNameWithoutExtension As String = Guid.NewGuid.ToString()

            Dim copyAction As Action = wrappedShape.CopyAction


            Dim thumbnail As Byte() = ThumbnailCreator.CreateThumbnail(copyAction)

            Dim tmp = ShapeSerializer.CopyAndSerialize(copyAction)
            Dim serializedData As Byte() = tmp.Item1
            ' The selection type detected during serialization is stored next to the bytes it
            ' describes.
            Dim selectionType As ShapeSerializer.SupportedTypes = tmp.Item2

            Dim powerPointShapeWrapper As PowerPointShapeWrapper = TryCast(wrappedShape, PowerPointShapeWrapper)
            ' For wrappers that are not PowerPointShapeWrapper, the cast yields Nothing and the
            ' fixer receives Nothing as the shape.
            Dim serializedPptData = PowerPointClipboardShapeFixer.TryFixPowerPointShape(serializedData, powerPointShapeWrapper?.Shape)

            Return New StoredShape(id, wrappedShape.Name, wrappedShape.Text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, serializedPptData, selectionType, wrappedShape.PositionRelativeToSlide, wrappedShape.ExcelImportInfo, wrappedShape.PowerBiMetadata, New Tags)
        End Function
    End Class
End Namespace
