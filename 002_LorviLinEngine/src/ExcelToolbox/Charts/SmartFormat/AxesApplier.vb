Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>Gives the chart's primary category and value axes the style's line, tick marks and labels.</summary>
    Public Class AxesApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.CategoryAxisStyle IsNot Nothing OrElse chartStyle.ValueAxisStyle IsNot Nothing
        End Function

        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            ' A chart without the axis (a pie) is left as it is.
            If chartStyle.CategoryAxisStyle IsNot Nothing AndAlso chart.HasAxis(XlAxisType.xlCategory) Then
                chartStyle.CategoryAxisStyle.ApplyToAxis(DirectCast(chart.Axes(XlAxisType.xlCategory), Axis))
            End If
            If chartStyle.ValueAxisStyle IsNot Nothing AndAlso chart.HasAxis(XlAxisType.xlValue) Then
                chartStyle.ValueAxisStyle.ApplyToAxis(DirectCast(chart.Axes(XlAxisType.xlValue), Axis))
            End If
        End Sub
    End Class
End Namespace
