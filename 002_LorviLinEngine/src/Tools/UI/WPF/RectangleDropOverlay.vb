Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word

Namespace Tools.UI.WPF
    ''' <summary>
    ''' The drop zone of a library item: a window over the host window whose document area takes
    ''' the drop, the counterpart of <see cref="RectangleNoDropOverlay"/>. The caller closes it.
    ''' </summary>
    Public Class RectangleDropOverlay
        Inherits OverlayWindowBase
        Implements IDisposable

        Private ReadOnly _dropArea As New RectangleGeometry()

        Public Sub New()
            AllowDrop = True
            ' A nearly transparent fill still takes the mouse, so the drop lands here.
            Content = New Path With {.Fill = New SolidColorBrush(Color.FromArgb(1, 255, 255, 255)), .Data = _dropArea}
        End Sub

        Friend Overloads Sub Show(presentation As MsPowerPoint.Presentation)
            Show(presentation.GetWindowRectangle, presentation.GetSlidePaneRectangle(True).ToRect())
        End Sub

        Friend Overloads Sub Show(workbook As MsExcel.Workbook)
            Show(workbook.GetWindowRectangle, workbook.GetSpreadsheetRectangle)
        End Sub

        Friend Overloads Sub Show(document As MsWord.Document)
            Show(document.GetWindowRectangle, document.GetRectangle)
        End Sub

        Private Overloads Sub Show(window As RectangleF, dropArea As Rect)
            Left = window.Left
            Top = window.Top
            Width = window.Width
            Height = window.Height
            _dropArea.Rect = dropArea
            MyBase.Show()
        End Sub

        Protected Overrides Sub HighlightForm_MouseMove(sender As Object, e As EventArgs)
            ' Stays while the item is dragged over it.
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class
End Namespace
