Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>Gives the titles the chart's axes show the style's font and fill.</summary>
    Public Class ChartAxisTitleApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.CategoryAxisTitleStyle IsNot Nothing OrElse chartStyle.ValueAxisTitleStyle IsNot Nothing
        End Function

        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            ApplyToAxisTitle(chart, XlAxisType.xlCategory, chartStyle.CategoryAxisTitleStyle)
            ApplyToAxisTitle(chart, XlAxisType.xlValue, chartStyle.ValueAxisTitleStyle)
        End Sub

        ''' <summary>An axis without a title gets none: only shown titles are formatted.</summary>
        Private Shared Sub ApplyToAxisTitle(chart As Chart, axisType As XlAxisType, labelStyle As ChartLabelStyle)
            If labelStyle Is Nothing OrElse Not chart.HasAxis(axisType) Then Return
            Dim axis = DirectCast(chart.Axes(axisType), Axis)
            If Not axis.HasTitle Then Return
            labelStyle.ApplyToLabel(axis.AxisTitle.Font, axis.AxisTitle.Format)
        End Sub
    End Class
End Namespace
