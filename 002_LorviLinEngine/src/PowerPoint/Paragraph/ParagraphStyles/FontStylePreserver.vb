Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps bold, italic and underline.</summary>
    Public Class FontStylePreserver
        Inherits PropertyPreserver(Of Tuple(Of MsoTriState, MsoTriState, MsoTriState))
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As Tuple(Of MsoTriState, MsoTriState, MsoTriState)
            Return Tuple.Create(target.Font.Bold, target.Font.Italic, target.Font.Underline)
        End Function
        Protected Overrides Sub Write(target As TextRange, value As Tuple(Of MsoTriState, MsoTriState, MsoTriState))
            target.Font.Bold = value.Item1
            target.Font.Italic = value.Item2
            target.Font.Underline = value.Item3
        End Sub
    End Class
End Namespace
