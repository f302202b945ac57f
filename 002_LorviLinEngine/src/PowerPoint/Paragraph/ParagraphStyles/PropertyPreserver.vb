Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>
    ''' Base of the appliers that keep one property of the target over the applier they wrap: the
    ''' value is read before the inner applier runs and written back after it.
    ''' </summary>
    Public MustInherit Class PropertyPreserver(Of T)
        Implements IParagraphStyleApplier

        Private ReadOnly _inner As IParagraphStyleApplier

        Protected Sub New(inner As IParagraphStyleApplier)
            _inner = inner
        End Sub

        Protected MustOverride Function Read(target As TextRange) As T
        Protected MustOverride Sub Write(target As TextRange, value As T)

        Public Sub ApplyTo(target As TextRange, style As ParagraphStyle) Implements IParagraphStyleApplier.ApplyTo
            Dim kept = Read(target)
            _inner.ApplyTo(target, style)
            Write(target, kept)
        End Sub
    End Class
End Namespace
