Imports System.Windows

Namespace Tools.UI.WPF.DragDrop
    ''' <summary>
    ''' When a mouse move counts as the start of a drag.
    ''' </summary>
    Public NotInheritable Class DragAndDropHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' True once the pointer is at least the system's minimum drag distance away from where the
        ''' button went down, on either axis.
        ''' </summary>
        Public Shared Function HasMouseMovedFromOriginalPosition(currentPosition As Point, originalPosition As Point) As Boolean
            Return Math.Abs(currentPosition.X - originalPosition.X) >= SystemParameters.MinimumHorizontalDragDistance OrElse
                   Math.Abs(currentPosition.Y - originalPosition.Y) >= SystemParameters.MinimumVerticalDragDistance
        End Function
    End Class
End Namespace
