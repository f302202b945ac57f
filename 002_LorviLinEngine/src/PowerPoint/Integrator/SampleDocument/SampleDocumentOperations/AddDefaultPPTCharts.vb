' Appends a slide titled with the default chart colours message and places a clustered column
' chart and a doughnut chart side by side, filling each through its embedded Excel workbook.
' ExecuteAsync builds the slide and runs CreateCharts, then stacks three info boxes under each
' other. Chart failures are logged and swallowed, so the info boxes are still added. The returned
' task is already complete.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddDefaultPPTCharts
    Implements ISampleDocumentOperation

    Private ReadOnly _titleOnlyLayout As CustomLayout

    Public Sub New(ByVal titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher, _
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        Dim ppSlides As Slides = newPresentation.Slides
        Dim chartSlide As Slide = ppSlides.AddSlide(ppSlides.Count + 1, _titleOnlyLayout)
        chartSlide.SetTitle(Messages.Instance.SampleDocumentPPT.DefaultChartColors, PpParagraphAlignment.ppAlignLeft)

        ' An exception from the column chart also skips the doughnut chart. Either way it is only
        ' logged, and the info boxes below are still created.
        Try
            CreateCharts(chartSlide)
        Catch ex As Exception
            Log.Info($"Could not complete Charts creation - {ex.Message}")
        End Try

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(chartSlide,
                                Messages.Instance.SampleDocumentPPT.DefaultChartColorsSlideCheckInfo, 0)
        ' The second box starts 10 units below the offset returned for the first one.
        Dim nextY2 As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(chartSlide,
                                        Messages.Instance.SampleDocumentPPT.DefaultChartColorsSlideNoteInfo, nextY + 10)
        SampleDocumentCreator.CreateCommentInfoTextBox(chartSlide, nextY + 10 + nextY2 + 10)
    
        Return TaskExtensions2.CompletedTask
    End Function

    Private Shared Sub CreateCharts(ByVal chartSlide As Slide)
        CreateClusteredColumnChart(chartSlide)
        CreateDoughnutChart(chartSlide)
    End Sub

    Private Shared Sub CreateClusteredColumnChart(ByVal chartSlide As Slide)
        'Add chart
        Log.Info("Creating Clustered Chart - CloseAndRelease")
        ' The chart starts at left 22 and is 362 wide, so it ends at 384, leaving a 19-point gap
        ' before the doughnut chart at 403. Both charts share top 107 and height 355.
        Dim objChart As Shape = chartSlide.Shapes.AddChart(MsExcel.XlChartType.xlColumnClustered, 22, 107, 362, 355)

        'Set chart data to series
        Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        ' Activate opens the chart's workbook before the Workbook property is read.
        objChart.Chart.ChartData.Activate()
        xlWb = objChart.Chart.ChartData.Workbook
        Dim realName As Object = xlWb.Worksheets(1).Name

        ' Row 1 gets three more series names and row 2 their values, in columns E to G. Columns A
        ' to D are left as they are.
        With xlWb.Worksheets(1)
            .Range("E1").Value = "Series 4"
            .Range("F1").Value = "Series 5"
            .Range("G1").Value = "Series 6"
            .Range("E2").Value = 2.5
            .Range("F2").Value = 4.4
            .Range("G2").Value = 5
        End With

        ' The sheet name is quoted so that names with spaces still parse. For a sheet named Sheet1
        ' this gives ='Sheet1'!$A$1:$G$2, so only rows 1 and 2 are plotted.
        Dim source As String = $"='{realName}'!$A$1:$G$2"
        objChart.Chart.SetSourceData(source)

        ' A COMException while closing is only logged, so the chart stays on the slide even when
        ' the workbook cannot be closed.
        Try
            xlWb.CloseAndRelease()
            Log.Info("Clustered chart created, close excel window")
        Catch e As System.Runtime.InteropServices.COMException
            Log.Info($"Could not close the Excel workbook for Clustered chart{e.Message}")
        End Try
    End Sub

    Private Shared Sub CreateDoughnutChart(ByVal chartSlide As Slide)
        'Add chart
        Log.Info("Creating Doughnut Chart - CloseAndRelease")
        Dim objChart2 As Shape = chartSlide.Shapes.AddChart(MsExcel.XlChartType.xlDoughnut, 403, 107, 362, 355)
        Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = Nothing

        objChart2.Chart.ChartData.Activate()
        xlWb = objChart2.Chart.ChartData.Workbook
        ' Column A gets six series labels in rows 2 to 7, column B gets their values, and the B1
        ' header is cleared. No source range is set afterwards, so the chart keeps the range it
        ' already reads.
        With xlWb.Worksheets(1)
            .Range("B1").Value = ""
            .Range("A2").Value = "Series 1"
            .Range("A3").Value = "Series 2"
            .Range("A4").Value = "Series 3"

            .Range("A5").Value = "Series 4"
            .Range("A6").Value = "Series 5"
            .Range("A7").Value = "Series 6"
            .Range("B2").Value = 2
            .Range("B3").Value = 3.2
            .Range("B4").Value = 1.4
            .Range("B5").Value = 1.2

            .Range("B6").Value = 2
            .Range("B7").Value = 3
        End With
        
        Try
            xlWb.CloseAndRelease()
            Log.Info("Doughnut chart created, close excel window")
        Catch e As System.Runtime.InteropServices.COMException
            Log.Info($"Could not close the Excel workbook for Doughnut chart{e.Message}")
        End Try
    End Sub
End Class
End Namespace
