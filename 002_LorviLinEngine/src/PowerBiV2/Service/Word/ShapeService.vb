Imports System.Drawing
Imports System.Drawing.Imaging
Imports Newtonsoft.Json.Linq
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports ShapeNotFoundException = LorviLin.Engine.PowerBi.Exceptions.ShapeNotFoundException

Namespace PowerBiV2.Service.Word
    ''' <summary>
    ''' The pictures of Power BI links in the Word document of one window: inserted in line at a
    ''' range, replaced in place, found again from their shape information.
    ''' </summary>
    Friend Class ShapeService
        Implements IShapeService

        Private ReadOnly _window As Microsoft.Office.Interop.Word.Window

        Public Sub New(window As Microsoft.Office.Interop.Word.Window)
            _window = window
        End Sub

        ''' <summary>
        ''' targetInfo is the Word range to insert at.
        ''' </summary>
        Public Function InsertScaledBitmap(targetInfo As Object, bitmap As Bitmap, scale As Double) As IShape Implements IShapeService.InsertScaledBitmap
            Dim range = DirectCast(targetInfo, Microsoft.Office.Interop.Word.Range)
            Using file As New TemporaryFile(".png")
                bitmap.Save(file.Path, ImageFormat.Png)
                Dim picture As New WordInlineShape(range.InlineShapes.AddPicture(file.Path, False, True, range))
                BaseShape.ScaleBitmap(picture, scale)
                Return picture
            End Using
        End Function

        Public Function ReplaceBitmap(shapeInfo As ShapeInfo, bitmap As Bitmap) As IShape Implements IShapeService.ReplaceBitmap
            Dim shape = DirectCast(GetShape(shapeInfo), WordShape)
            Using file As New TemporaryFile(".png")
                bitmap.Save(file.Path, ImageFormat.Png)
                Return shape.ReplaceWith(file.Path, _window.Document)
            End Using
        End Function

        Public Function GetShape(shapeInfo As ShapeInfo) As IShape Implements IShapeService.GetShape
            Dim shape = _window.Document.GetAllShapes().FirstOrDefault(Function(candidate) candidate.SameShapeAs(shapeInfo))
            If shape Is Nothing Then Throw New ShapeNotFoundException()
            Return shape
        End Function

        Public Function GetShape(shapeInfo As JObject) As IShape Implements IShapeService.GetShape
            Return GetShape(shapeInfo.ToObject(Of WordShapeInfo)())
        End Function
    End Class
End Namespace
