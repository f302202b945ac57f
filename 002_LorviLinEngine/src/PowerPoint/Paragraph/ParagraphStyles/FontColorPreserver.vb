Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps the font colour.</summary>
    Public Class FontColorPreserver
        Inherits PropertyPreserver(Of Integer)
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As Integer
            Return target.Font.Color.RGB
        End Function
        Protected Overrides Sub Write(target As TextRange, value As Integer)
            target.Font.Color.RGB = value
        End Sub
    End Class
End Namespace
