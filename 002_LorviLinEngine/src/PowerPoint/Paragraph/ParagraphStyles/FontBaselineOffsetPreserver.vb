Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps superscript and subscript (the baseline offset).</summary>
    Public Class FontBaselineOffsetPreserver
        Inherits PropertyPreserver(Of Single)
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As Single
            Return target.Font.BaselineOffset
        End Function
        Protected Overrides Sub Write(target As TextRange, value As Single)
            target.Font.BaselineOffset = value
        End Sub
    End Class
End Namespace
