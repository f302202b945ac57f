Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps the font name.</summary>
    Public Class FontNamePreserver
        Inherits PropertyPreserver(Of String)
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As String
            Return target.Font.Name
        End Function
        Protected Overrides Sub Write(target As TextRange, value As String)
            target.Font.Name = value
        End Sub
    End Class
End Namespace
