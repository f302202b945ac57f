' Turns the theme-based colors of each prepared cell into fixed colors by reading the resolved
' color, resetting the color index, and writing the same value back. Prepare runs once per cell
' and works on the interior, the font and the borders in that order. Each cell adds one success or
' one failure to the shared report. The wait-form updater is set up on the first cell and advanced
' after every cell.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language.Messages
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
Friend Class ConvertThemeColorsToFixedColorsPrepareAction
    Inherits PrepareAction(Of MsExcel.Range)

    Private Const ActionType As PrepareActionType = PrepareActionType.ConvertThemeColorsToFixedColors
    Private ReadOnly _report As SimplePrepareReport
    Private ReadOnly _prepareWaitFormUpdater As RangePrepareWaitFormUpdater

    ''' <summary>
    ''' Used both as the reset value and as the marker for an interior with no fill.
    ''' </summary>
    Private Const DefaultColorIndex As Integer = -4142

    Friend Overrides ReadOnly Property CheckRange As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Overrides ReadOnly Property Description As String
        Get
            Return Instance.Excel.Modeling.Clean.CleanAction.ConvertThemeColorsToFixedColorsDescription
        End Get
    End Property

    Public Sub New()
        _report = New SimplePrepareReport(Instance.Excel.Modeling.Clean.CleanReport.ConvertThemeColorsToFixedColorsSuccess,
                                          Instance.Excel.Modeling.Clean.CleanReport.ConvertThemeColorsToFixedColorsFailure,
                                          Instance.Excel.Modeling.Clean.CleanReport.ConvertThemeColorsToFixedColorsSuccessPlural,
                                          Instance.Excel.Modeling.Clean.CleanReport.ConvertThemeColorsToFixedColorsFailurePlural,
                                          False)
        ' The updater holds the same report instance, so the counts it shows are the ones Prepare
        ' increments.
        _prepareWaitFormUpdater = New RangePrepareWaitFormUpdater(_report, PrepareActionType.ConvertThemeColorsToFixedColors)
    End Sub

    Protected Overrides Sub Prepare(cell As MsExcel.Range)
        _prepareWaitFormUpdater.InitializeIfNeeded(cell)
        Dim c As Long

        Try
            ' Cells whose interior already has the default index are left alone, because there is
            ' no fill color to convert.
            If CInt(cell.Interior.ColorIndex) <> DefaultColorIndex Then
                c = cell.Interior.Color
                cell.Interior.ColorIndex = DefaultColorIndex
                cell.Interior.Color = c
            End If

            ' Excel returns DBNull when a range has mixed font colors, so there is no single value
            ' to capture and write back.
            If TypeOf cell.Font.Color IsNot DBNull Then
                c = cell.Font.Color
                cell.Font.ColorIndex = DefaultColorIndex
                cell.Font.Color = c
            End If

            FixBordersColor(cell)

            _report.Success += 1
        Catch ex As Exception
            Log.Error("couldn't convert to fixed color", ex)
            _report.Failed += 1
            _prepareWaitFormUpdater.Fail()
        End Try

        _prepareWaitFormUpdater.SetProgress()
    End Sub

    Private Shared Sub FixColor(b As MsExcel.Border)
        ' Borders with no line style are skipped, since they show no color.
        If b.LineStyle <> MsExcel.XlLineStyle.xlLineStyleNone Then
            Dim c As Long = b.Color
            b.ColorIndex = DefaultColorIndex
            b.Color = c
        End If
    End Sub

    Private Shared Sub FixBordersColor(cell As MsExcel.Range)
        ' Only these six edges are converted, so inside borders are not touched.
        Dim borderIndexes As New List(Of MsExcel.XlBordersIndex) From {MsExcel.XlBordersIndex.xlDiagonalDown,
                                                                     MsExcel.XlBordersIndex.xlDiagonalUp,
                                                                     MsExcel.XlBordersIndex.xlEdgeBottom,
                                                                     MsExcel.XlBordersIndex.xlEdgeLeft,
                                                                     MsExcel.XlBordersIndex.xlEdgeRight,
                                                                     MsExcel.XlBordersIndex.xlEdgeTop}

        borderIndexes.ForEach(Sub(b) FixColor(cell.Borders(b)))
    End Sub
End Class
End Namespace
