Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' After the applier it wraps, sets the text in the theme's body font: "+mn-lt" names that
    ''' font, so the text follows the theme of the presentation it is in.
    ''' </summary>
    Public Class BodyFontApplier
        Implements IParagraphStyleApplier

        Public Const ThemeBodyFont As String = "+mn-lt"

        Private ReadOnly _inner As IParagraphStyleApplier

        Public Sub New(inner As IParagraphStyleApplier)
            _inner = inner
        End Sub

        Public Sub ApplyTo(target As TextRange, style As ParagraphStyle) Implements IParagraphStyleApplier.ApplyTo
            _inner.ApplyTo(target, style)
            target.Font.Name = ThemeBodyFont
        End Sub
    End Class
End Namespace
