' Converts PowerPoint slide coordinates in points into WPF pixels for the active document window.
' Rectangles are split into corner pairs, and the presentation and its window are checked. The
' window is then switched to normal view with the slide pane active, each point is mapped to
' screen pixels and divided by the display scaling, and the window state is restored afterwards.
' If any check fails, the chain returns Nothing rather than a partial list. The rectangle entry
' point relies on the converted list keeping the same order and count as the input points.
Imports System.Drawing
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Windows

Namespace Tools.Powerpoint
    ''' <summary>
    ''' Useful class to convert points to WPF pixels regardless of bounds
    ''' </summary>
    Public Class PointsToWPFPixelsConverter

        ''' <summary>
        ''' Screen pixels from PointsToScreenPixelsX/Y are divided by the scaling factors to give
        ''' WPF units; for example, with XScaling 1.5 a point that maps to 300 screen pixels becomes
        ''' 200. The window must already be in the right view, which SwitchViewAndConvert ensures.
        ''' </summary>
        Public Shared Function Convert(point As System.Windows.Point, win As DocumentWindow) As System.Windows.Point

            Dim p = New System.Windows.Point(
                win.PointsToScreenPixelsX(CSng(point.X)) / WindowsAPI.WindowPosition.XScaling,
                win.PointsToScreenPixelsY(CSng(point.Y)) / WindowsAPI.WindowPosition.YScaling
            )
            Return p
        End Function

        ''' <summary>
        ''' Important note: works only if the scrolls are at their initial position. to be used exclusively when drawing 
        ''' bounds of the first calculation (not shape drawn with ShapeBuilder when user selects tooth, bullet, ... )
        ''' in particular do not work when drawing in a scrollable table
        ''' </summary>
        Public Shared Function CheckWindowAndConvert(ByVal rectangles As IEnumerable(Of RectangleWithRotation), ByVal pres As Presentation, Optional ByRef selectionChanged As Boolean = False) As IEnumerable(Of RectangleWithRotation)
            ' Materialized so that r(i / 2) can index back to the source rectangle after
            ' conversion and pick up its rotation.
            Dim r = rectangles.ToList()

            ' Each rectangle contributes exactly two points, top-left then bottom-right, so points
            ' 2k and 2k+1 belong to rectangle k.
            Dim points = r.SelectMany(
                Function(rec) New System.Windows.Point() {
                    New System.Windows.Point(rec.Left, rec.Top),
                    New System.Windows.Point(rec.Right, rec.Bottom)
                }
            )

            ' Get the screen points
            points = CheckAndConvert(points, pres, selectionChanged)

            ' Nothing means the presentation or window failed validation, and it is passed on
            ' instead of an empty list.
            If points Is Nothing Then
                Return Nothing
            End If

            Dim l = New List(Of RectangleWithRotation)
            ' Step 2 walks the corner pairs. For example, converted points (10,20) and (110,70)
            ' give left 10, top 20, width 100 and height 50, and the rotation is copied unchanged
            ' from the source rectangle.
            For i As Integer = 0 To points.Count - 1 Step 2
                Dim left As Single = CSng(points(i).X)
                Dim top As Single = CSng(points(i).Y)
                Dim width = CSng(points(i + 1).X - left)
                Dim height = CSng(points(i + 1).Y - top)

                Dim rect = New Drawing.RectangleF(left, top, width, height)
                Dim rectRot = New RectangleWithRotation(r(CInt(i / 2)).Rotation, rect, False)

                l.Add(rectRot)
            Next

            Return l
        End Function

        ''' <summary>
        ''' TryGetActiveWindow may yield Nothing; the window overload rejects that case.
        ''' </summary>
        Public Shared Function CheckAndConvert(ByVal points As IEnumerable(Of System.Windows.Point), ByVal pres As Presentation, ByRef selectionChanged As Boolean) As IEnumerable(Of System.Windows.Point)
            If IsInvalid(pres) Then Return Nothing
            Dim win = pres.TryGetActiveWindow()

            Return CheckAndConvert(points, win, selectionChanged)
        End Function

        Private Shared Function CheckAndConvert(ByVal points As IEnumerable(Of System.Windows.Point), ByVal win As DocumentWindow, ByRef selectionChanged As Boolean) As IEnumerable(Of System.Windows.Point)
            ' Rejects a missing window, a window with no displayed slide, or a minimized window.
            If IsInvalid(win) Then Return Nothing

            Return SwitchViewAndConvert(points, win, selectionChanged)
        End Function

        Private Shared Function SwitchViewAndConvert(ByVal points As IEnumerable(Of System.Windows.Point), ByVal win As DocumentWindow, ByRef selectionChanged As Boolean) As IEnumerable(Of System.Windows.Point)
            ' The restorer is created before the view is changed so that Finally can revert it;
            ' selectionChanged receives the result of Restore even when conversion throws.
            Dim winState As New WindowStateRestorer(win)
            Try

                ' Normal view with the slide pane active makes the point-to-pixel mapping refer to
                ' the slide pane.
                win.ViewType = PpViewType.ppViewNormal
                win.Panes.Activate(PpViewType.ppViewSlide)

                Return Convert(points, win)
            Finally
                selectionChanged = winState.Restore()
            End Try
        End Function

        Private Shared Function Convert(ByVal points As IEnumerable(Of System.Windows.Point), ByVal win As DocumentWindow) As List(Of System.Windows.Point)
            ' ToList forces every conversion to run now, while the view is switched, rather than
            ' lazily after Finally has restored the window.
            Return points.Select(Function(p) Convert(p, win)).ToList()
        End Function

        Private Shared Function IsInvalid(ByVal win As DocumentWindow) As Boolean
            ' OrElse short-circuits, so GetDisplayedSlide is never called with Nothing.
            Return win Is Nothing OrElse ToolsPpt.GetDisplayedSlide(win) Is Nothing OrElse
                win.WindowState = PpWindowState.ppWindowMinimized
        End Function

        Private Shared Function IsInvalid(ByVal pres As Presentation) As Boolean
            ' OrElse short-circuits, so HasNonMinimizedWindow is never called on Nothing.
            Return pres Is Nothing OrElse Not pres.HasNonMinimizedWindow()
        End Function

    End Class

End Namespace
