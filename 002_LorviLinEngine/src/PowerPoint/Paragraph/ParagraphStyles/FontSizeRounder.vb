Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' Runs the applier it wraps, then rounds the font size to the nearest whole point (slides
    ''' resized to another height end with fractional sizes).
    ''' </summary>
    Public Class FontSizeRounder
        Implements IParagraphStyleApplier

        Private ReadOnly _inner As IParagraphStyleApplier

        Public Sub New(inner As IParagraphStyleApplier)
            _inner = inner
        End Sub

        Public Sub ApplyTo(target As TextRange, style As ParagraphStyle) Implements IParagraphStyleApplier.ApplyTo
            _inner.ApplyTo(target, style)
            target.Font.Size = CSng(Math.Round(target.Font.Size, MidpointRounding.AwayFromZero))
        End Sub
    End Class
End Namespace
