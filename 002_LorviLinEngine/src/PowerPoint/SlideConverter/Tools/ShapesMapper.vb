Imports Microsoft.Office.Interop

Namespace PowerPoint.SlideConverter.Tools
''' <summary>
''' Maps a source shape to the destination shape with the same Shape.Id.
''' </summary>
Public Class ShapesMapper
    Implements IShapesMapper

    Private ReadOnly _destShapes As IList(Of MsPowerPoint.Shape)

    Public Sub New(destShapes As IList(Of MsPowerPoint.Shape))
        _destShapes = destShapes
    End Sub

    Public Function GetCorrespondingShape(sourceShape As MsPowerPoint.Shape) As MsPowerPoint.Shape Implements IShapesMapper.GetCorrespondingShape
        Return MapTo(sourceShape, _destShapes)
    End Function

    ''' <summary>
    ''' Retrieves the corresponding shape in the master. the shapes have to be matched or it can crash the batch
    ''' </summary>
    ''' <param name="shape">current shape of the slide</param>
    ''' <param name="shapes">shapes of the layout</param>
    ''' <returns></returns>
    Private Shared Function MapTo(shape As MsPowerPoint.Shape, shapes As IEnumerable(Of MsPowerPoint.Shape)) As MsPowerPoint.Shape
        ' Nothing when no destination shape has the Id. SingleOrDefault throws if two of them
        ' share it.
        Dim correspondingShape As MsPowerPoint.Shape = shapes.SingleOrDefault(Function(s) s.Id = shape.Id)
        Return correspondingShape
    End Function

End Class
End Namespace
