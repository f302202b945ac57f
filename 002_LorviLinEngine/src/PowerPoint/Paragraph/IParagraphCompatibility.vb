' Offers two Boolean compatibility checks, one for a whole shape and one for a text range, so
' callers test whichever object they hold.
Namespace PowerPoint.Paragraph
Friend Interface IParagraphCompatibility
    Function CheckShapeCompatible(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
    Function CheckTextRangeCompatible(textRange As Microsoft.Office.Interop.PowerPoint.TextRange) As Boolean
End Interface
End Namespace
