Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' Leaves the paragraph as it is.
    ''' </summary>
    Public Class DoNothingApplier
        Implements IParagraphStyleApplier

        Public Sub ApplyTo(target As TextRange, style As ParagraphStyle) Implements IParagraphStyleApplier.ApplyTo
        End Sub
    End Class
End Namespace
