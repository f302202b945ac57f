Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
    Public Module PptShapesExtensions
        ''' <summary>The shapes of a slide, layout or master, in their z-order.</summary>
        <Extension>
        Public Function ToList(shapes As Microsoft.Office.Interop.PowerPoint.Shapes) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            Dim list As New List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In shapes
                list.Add(shape)
            Next
            Return list
        End Function
    End Module
End Namespace
