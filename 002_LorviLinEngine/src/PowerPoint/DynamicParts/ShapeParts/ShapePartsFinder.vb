' Collects the ShapeParts in a presentation by scanning the shapes of its slides, of the masters
' returned by MastersList(True), and of each master's custom layouts. Each shape is expanded
' through InnerShapes, and each inner shape is offered to ShapePartBuilder.TryBuildShapePart.
' Results are ordered with slides first, then masters, then layouts.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.DynamicParts.ShapeParts
    Public Class ShapePartsFinder
        Public Shared Function GetShapeParts(ByVal presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As List(Of ShapePart)
            Dim slidesShapeParts = presentation.SlideList().SelectMany(AddressOf GetShapePartsFromSlide)

            Dim masters = presentation.MastersList(True)
            Dim mastersShapeParts = masters.SelectMany(AddressOf GetShapePartsFromMaster)
            Dim layoutsShapeParts = masters.SelectMany(Function(master) master.LayoutsList()).SelectMany(AddressOf GetShapePartsFromLayout)

            ' ToList forces the lazy SelectMany chains, so all scanning happens here rather than
            ' when the caller iterates.
            Return slidesShapeParts.Concat(mastersShapeParts).Concat(layoutsShapeParts).ToList()
        End Function

        Private Shared Function GetShapePartsFromMaster(ByVal master As Microsoft.Office.Interop.PowerPoint.Master) As IEnumerable(Of ShapePart)
            Return GetShapeParts(master.Shapes)
        End Function

        Public Shared Function GetShapePartsFromSlide(ByVal slide As Microsoft.Office.Interop.PowerPoint.Slide) As IEnumerable(Of ShapePart)
            Return GetShapeParts(slide.Shapes)
        End Function

        Private Shared Function GetShapePartsFromLayout(ByVal layout As Microsoft.Office.Interop.PowerPoint.CustomLayout) As IEnumerable(Of ShapePart)
            Return GetShapeParts(layout.Shapes)
        End Function

        Private Shared Function GetShapeParts(ByVal shapes As Microsoft.Office.Interop.PowerPoint.Shapes) As IEnumerable(Of ShapePart)
            ' Each Shapes collection is converted to a list and fully scanned before its results
            ' are returned.
            Return shapes.ToList.SelectMany(Function(shape) GetShapePartsFromShape(shape)).ToList()
        End Function

        Public Shared Function GetShapePartsFromShape(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As IEnumerable(Of ShapePart)
            ' A Nothing result marks an inner shape without a tag, and those results are filtered
            ' out of the lazy sequence.
            Return shape.InnerShapes().Select(Function(innerShape) ShapePartBuilder.TryBuildShapePart(innerShape)).Where(Function(shapePart) shapePart IsNot Nothing)
        End Function

    End Class
End Namespace
