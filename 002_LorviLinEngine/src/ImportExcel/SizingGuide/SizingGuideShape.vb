' Draws the sizing guide on a worksheet at the current Excel selection, sized like a chosen
' PowerPoint shape, and later removes it. The drawing itself is done by SizingGuideShapes. Removal
' finds guides by the name that class gives them, so both must agree on that name. When there is
' no worksheet, Show does nothing and Hide reports success.
Imports System.Collections.Generic
Imports LorviLin.Common
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace ImportExcel.SizingGuide
    Public Class SizingGuideShape
        Private ReadOnly _activeWorksheet As MsExcel.Worksheet

        Public Sub New(activeWorksheet As MsExcel.Worksheet)
            _activeWorksheet = activeWorksheet
        End Sub

        Public Sub Show(ByVal destinationShape As MsPowerPoint.Shape)
            If _activeWorksheet Is Nothing Then Return
            Dim topLeft As ValueTuple(Of Single, Single) = TryGetTopLeft(_activeWorksheet.Application)
            Dim shapes = _activeWorksheet.Shapes
            Dim pictures As MsExcel.Pictures = _activeWorksheet.Pictures()
            ' TryGetTopLeft returns (top, left), so Item2 is passed as left and Item1 as top. The
            ' guide takes the PowerPoint shape's width and height.
            SizingGuideShapes.Draw(shapes, pictures, topLeft.Item2, topLeft.Item1, destinationShape.Width, destinationShape.Height)
            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.XLSPPTSizingGuideDisplay)
        End Sub

        ''' <summary>
        ''' Anchors the guide on the selected range, else on the active chart's chart area, else on
        ''' the sheet origin (0, 0).
        ''' </summary>
        Private Shared Function TryGetTopLeft(application As MsExcel.Application) As ValueTuple(Of Single, Single)
            Dim range As MsExcel.Range = TryCast(application.Selection, MsExcel.Range)
            If range IsNot Nothing Then
                Return (range.Top, range.Left)
            Else
                Dim chart As MsExcel.Chart = application.ActiveChart
                If chart IsNot Nothing Then
                    Return (chart.ChartArea.Top, chart.ChartArea.Left)
                Else
                    Return (0F, 0F)
                End If
            End If
        End Function

        Public Function Hide() As Boolean
            If _activeWorksheet Is Nothing Then Return True

            Dim shapes As IEnumerable(Of MsExcel.Shape) = GetSheetShapes()
            Dim succeedDeleting As Boolean = True

            ' ToList copies the matches first, so deleting does not change the collection being
            ' enumerated. A failed deletion is logged and makes the result False, but the
            ' remaining guides are still tried.
            For Each shape As MsExcel.Shape In shapes.Where(AddressOf SizingGuideShapes.IsAnIndicatorShape).ToList()
                Try
                    shape.Delete()
                Catch ex As Exception
                    Logging.Log.Fatal("Could not delete shape", ex)
                    succeedDeleting = False
                End Try
            Next

            Return succeedDeleting
        End Function

        Private Function GetSheetShapes() As IEnumerable(Of MsExcel.Shape)
            Try
                Return _activeWorksheet.Shapes.Cast(Of MsExcel.Shape)()
            Catch
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
