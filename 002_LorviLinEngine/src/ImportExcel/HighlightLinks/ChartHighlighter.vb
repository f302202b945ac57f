' Draws and removes highlight shapes on charts that carry an export identifier, either on a single
' chart sheet or on the charts embedded in a worksheet. The constructor picks one mode: the chart
' sheet is kept only when the worksheet yields no chart objects, so at most one of the two fields
' is set. A chart counts as an export when the alternative text of any of its shapes passes
' ExportID.StringIsId. Show draws one highlight per qualifying chart and returns how many it drew.
' Hide asks LinkHighlight to delete the highlights and returns whether every deletion succeeded.
Imports System.Linq
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.HighlightLinks
    Public Class ChartHighlighter
        ''' <summary>
        ''' Passed to LinkHighlight.DrawHighlight as both the left and the top of the highlight, so
        ''' it begins 4 points outside the chart origin.
        ''' </summary>
        Private Const ExcelAlignementOffset As Single = -4
        ''' <summary>
        ''' Added to the width and height before drawing, then used again to shift the drawn shape
        ''' by the same amount left and up.
        ''' </summary>
        Private Const ExcelShapeOffset As Single = -1

        Private ReadOnly _activeChartObjects As ChartObjects
        Private ReadOnly _activeChartSheet As Chart

        Public Sub New(activeWorksheet As Worksheet, activeChartSheet As Chart)
            ' The null-conditional call gives Nothing when there is no worksheet, and TryCast
            ' gives Nothing when the result is not a ChartObjects collection.
            _activeChartObjects = TryCast(activeWorksheet?.ChartObjects(), ChartObjects)
            If _activeChartObjects Is Nothing Then _activeChartSheet = activeChartSheet
        End Sub

        Public Function Hide() As Boolean
            ' In chart-sheet mode there is only one chart, so its result is returned directly.
            If _activeChartSheet IsNot Nothing Then Return LinkHighlight.DeleteHighlights(GetChartShapes(_activeChartSheet))

            Dim isSuccess = True
            If _activeChartObjects IsNot Nothing Then
                For Each chartObject As ChartObject In _activeChartObjects
                    ' DeleteHighlights is called before AndAlso, so every chart is still cleaned
                    ' after an earlier failure, and the flag stays False once any deletion fails.
                    isSuccess = LinkHighlight.DeleteHighlights(GetChartShapes(chartObject.Chart)) AndAlso isSuccess
                Next
            End If
            Return isSuccess
        End Function

        Private Shared Function GetChartShapes(chart As Chart) As IEnumerable(Of Shape)
            ' Returns an empty list when the chart exposes no shapes, so callers can enumerate the
            ' result without checking first.
            Return If(chart.IsChartShapesAvailable, chart.Shapes.Cast(Of Shape), New List(Of Shape)())
        End Function

        Public Function Show() As Integer
            ' Each part returns 0 when its mode is not active, so the sum counts only the charts
            ' of the active mode.
            Return ShowInChartSheet() + ShowInRegularSheet()
        End Function

        Private Function ShowInChartSheet() As Integer
            If Not IsChartSheetAnExport Then Return 0

            ' A chart sheet is measured by its ChartArea, while embedded charts use the size of
            ' their ChartObject.
            Dim chartWidth = CSng(_activeChartSheet.ChartArea.Width)
            Dim chartHeight = CSng(_activeChartSheet.ChartArea.Height)
            DrawIndicators(_activeChartSheet, chartWidth, chartHeight)
            Return 1
        End Function

        Private Function IsChartSheetAnExport() As Boolean
            Return _activeChartSheet IsNot Nothing AndAlso
                   IsExcelExport(_activeChartSheet) AndAlso
                   _activeChartSheet.IsChartShapesAvailable()
        End Function

        Private Shared Function IsExcelExport(chart As Chart) As Boolean
            If chart Is Nothing Then Return False

            Dim chartShapes = GetChartShapes(chart)
            ' Any stops at the first shape whose alternative text is recognised as an export
            ' identifier.
            Return chartShapes.Any(Function(shape As Shape) ExportID.StringIsId(shape.AlternativeText))
        End Function

        Private Function ShowInRegularSheet() As Integer
            If _activeChartObjects Is Nothing Then Return 0

            Dim numberOfHighlights = 0
            For Each chartObj As ChartObject In _activeChartObjects
                ' Charts with no identifier or no available shapes are skipped and not counted.
                If Not IsExcelExport(chartObj.Chart) OrElse Not chartObj.Chart.IsChartShapesAvailable() Then Continue For

                ' The count goes up before drawing, so a chart whose drawing throws inside
                ' DrawIndicators is still counted.
                numberOfHighlights += 1

                Dim chartWidth = CSng(chartObj.Width)
                Dim chartHeight = CSng(chartObj.Height)
                DrawIndicators(chartObj.Chart, chartWidth, chartHeight)
            Next
            Return numberOfHighlights
        End Function

        Private Shared Sub DrawIndicators(chart As Chart, width As Single, height As Single)
            Dim shapes = chart.Shapes
            Dim pictures = DirectCast(chart.Pictures(), Pictures)

            ' For a 400 by 300 chart, the highlight is requested at -4, -4 with a size of 399 by
            ' 299, then moved by -1 on each axis.
            Try
                ' full chart region
                Dim chartShape = LinkHighlight.DrawHighlight(shapes, pictures, ExcelAlignementOffset, ExcelAlignementOffset,
                                                             width + ExcelShapeOffset, height + ExcelShapeOffset)
                AdjustShapePosition(chartShape)
            Catch e As Exception
                ' Exceptions are not rethrown. On a hidden chart the failure is logged only as
                ' information, and in every other case it is logged as an error.
                If chart.IsHidden Then
                    Log.Info("Skipping invisible shape")
                    Return
                End If
                Log.Error($"Unexpected exception in {NameOf(DrawIndicators)}", e)
            End Try
        End Sub

        Private Shared Sub AdjustShapePosition(shape As Shape)
            shape.IncrementLeft(ExcelShapeOffset)
            shape.IncrementTop(ExcelShapeOffset)
        End Sub
    End Class
End Namespace
