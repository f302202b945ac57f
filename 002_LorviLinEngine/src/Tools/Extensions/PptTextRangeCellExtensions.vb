Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Whether a PowerPoint <see cref="TextRange"/> lies in a table cell.
    ''' </summary>
    Public Module PptTextRangeCellExtensions

        ''' <summary>
        ''' True when the shape that holds the text is a cell's: it lies neither on a slide, a
        ''' layout, a master nor in a group.
        ''' </summary>
        <Extension>
        Public Function IsInCell(textRange As TextRange) As Boolean
            Dim parentShape As Shape = textRange.TryGetParentShape()
            If parentShape Is Nothing Then Return False
            Dim holder As Object = parentShape.Parent
            Return Not (TypeOf holder Is Slide OrElse TypeOf holder Is CustomLayout OrElse
                        TypeOf holder Is Master OrElse TypeOf holder Is Shape)
        End Function

    End Module
End Namespace
