Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3

    ''' <summary>
    ''' Links the shapes of a layout, known by their NAME tag, to the shapes of a slide based on
    ''' that layout: a shape of the slide that carries the tag itself, else the placeholder of the
    ''' slide that stands at the same rank among the placeholders of the same type. The links are
    ''' read through the object model, so the presentation and the Open XML retriever its callers
    ''' hand in are not needed.
    ''' </summary>
    Friend Class LayoutToContentSlideShapeLinker
        Private Const NameTag As String = "NAME"

        Friend Sub New(presentation As IPresentationAsTocItem, openXmlRetriever As IOpenXmlRetriever)
        End Sub

        ''' <summary>
        ''' The shape of the slide linked to each id; ids with no such shape are left out.
        ''' </summary>
        Friend Function GetLinkedShapes(slide As MsPowerPoint.Slide, shapeIds As List(Of String)) As Dictionary(Of String, MsPowerPoint.Shape)
            Dim linked As New Dictionary(Of String, MsPowerPoint.Shape)
            If slide Is Nothing OrElse shapeIds Is Nothing Then Return linked
            Dim slideShapes As List(Of MsPowerPoint.Shape) = slide.ShapeList()
            Dim layoutShapes As List(Of MsPowerPoint.Shape) = slide.CustomLayout.Shapes.ToList()

            For Each id As String In shapeIds.Distinct()
                Dim shape As MsPowerPoint.Shape = ToolsPpt.GetShapeListFromTag(slideShapes, NameTag, id).FirstOrDefault()
                If shape Is Nothing Then
                    Dim layoutShape As MsPowerPoint.Shape = ToolsPpt.GetShapeListFromTag(layoutShapes, NameTag, id).FirstOrDefault()
                    If layoutShape IsNot Nothing Then shape = LinkedPlaceholder(layoutShape, layoutShapes, slideShapes)
                End If
                If shape IsNot Nothing Then linked.Add(id, shape)
            Next
            Return linked
        End Function

        Private Shared Function LinkedPlaceholder(layoutShape As MsPowerPoint.Shape, layoutShapes As List(Of MsPowerPoint.Shape), slideShapes As List(Of MsPowerPoint.Shape)) As MsPowerPoint.Shape
            If layoutShape.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then Return Nothing
            Dim placeholderType As MsPowerPoint.PpPlaceholderType = layoutShape.PlaceholderFormat.Type
            Dim rank As Integer = PlaceholdersOfType(layoutShapes, placeholderType).IndexOf(layoutShape)
            Dim slidePlaceholders As List(Of MsPowerPoint.Shape) = PlaceholdersOfType(slideShapes, placeholderType)
            If rank < 0 OrElse rank >= slidePlaceholders.Count Then Return Nothing
            Return slidePlaceholders(rank)
        End Function

        Private Shared Function PlaceholdersOfType(shapes As List(Of MsPowerPoint.Shape), placeholderType As MsPowerPoint.PpPlaceholderType) As List(Of MsPowerPoint.Shape)
            Return shapes.Where(Function(s) s.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder AndAlso s.PlaceholderFormat.Type = placeholderType).ToList()
        End Function
    End Class
End Namespace
