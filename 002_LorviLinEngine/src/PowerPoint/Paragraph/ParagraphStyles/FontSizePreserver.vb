Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps the font size.</summary>
    Public Class FontSizePreserver
        Inherits PropertyPreserver(Of Single)
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As Single
            Return target.Font.Size
        End Function
        Protected Overrides Sub Write(target As TextRange, value As Single)
            target.Font.Size = value
        End Sub
    End Class
End Namespace
