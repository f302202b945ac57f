Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Paragraph.ParagraphStyles
    ''' <summary>Keeps the paragraph's hyperlink.</summary>
    Public Class LinkPreserver
        Inherits PropertyPreserver(Of Tuple(Of String, String))
        Public Sub New(inner As IParagraphStyleApplier)
            MyBase.New(inner)
        End Sub
        Protected Overrides Function Read(target As TextRange) As Tuple(Of String, String)
            Dim link = target.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
            Return Tuple.Create(link.Address, link.SubAddress)
        End Function
        Protected Overrides Sub Write(target As TextRange, value As Tuple(Of String, String))
            Dim link = target.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
            If link.Address <> value.Item1 Then link.Address = value.Item1
            If link.SubAddress <> value.Item2 Then link.SubAddress = value.Item2
        End Sub
    End Class
End Namespace
