Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms
    ''' <summary>
    ''' Headers and footers are never arranged: the footer, date, slide number and header
    ''' placeholders, and the agenda's shapes (reminders, breadcrumb, agenda lines) that carry a
    ''' table-of-contents tag.
    ''' </summary>
    Public Class TocHeaderOrFooterDetector
        Implements ITocHeaderOrFooterDetector

        Private Shared ReadOnly HeaderAndFooterPlaceholders As MsPowerPoint.PpPlaceholderType() = {
            MsPowerPoint.PpPlaceholderType.ppPlaceholderFooter,
            MsPowerPoint.PpPlaceholderType.ppPlaceholderDate,
            MsPowerPoint.PpPlaceholderType.ppPlaceholderSlideNumber,
            MsPowerPoint.PpPlaceholderType.ppPlaceholderHeader
        }

        Public Function RemoveHeadersAndFootersFromList(shapeList As IList(Of MsPowerPoint.Shape)) As IList(Of MsPowerPoint.Shape) Implements ITocHeaderOrFooterDetector.RemoveHeadersAndFootersFromList
            Return shapeList.Where(Function(shape) Not IsHeaderOrFooter(shape)).ToList()
        End Function

        Private Shared Function IsHeaderOrFooter(shape As MsPowerPoint.Shape) As Boolean
            If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder AndAlso
               HeaderAndFooterPlaceholders.Contains(shape.PlaceholderFormat.Type) Then Return True
            Return TagKeys.ShapesTags.IsFoundOnShape(shape, TagKeys.ShapesTags.Toc.TocTemplateShape.ID) OrElse
                   TagKeys.ShapesTags.IsFoundOnShape(shape, TagKeys.ShapesTags.Toc.BuildTocShapeTag)
        End Function
    End Class
End Namespace
