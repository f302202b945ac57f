Namespace PowerPoint.Paragraph
    ''' <summary>Every shape and every paragraph takes the style.</summary>
    Friend Class AlwaysParagraphCompatible
        Implements IParagraphCompatibility

        Public Function CheckShapeCompatible(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean Implements IParagraphCompatibility.CheckShapeCompatible
            Return True
        End Function

        Public Function CheckTextRangeCompatible(textRange As Microsoft.Office.Interop.PowerPoint.TextRange) As Boolean Implements IParagraphCompatibility.CheckTextRangeCompatible
            Return True
        End Function
    End Class
End Namespace
