Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>Gives the gridlines the chart shows the line the style keeps for their axis.</summary>
    Public Class GridLineApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.MajorGridlines IsNot Nothing OrElse chartStyle.MinorGridlines IsNot Nothing
        End Function

        ''' <summary>Only gridlines already shown are formatted; whether they show is the visibility appliers' work.</summary>
        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            For Each axisType In {XlAxisType.xlCategory, XlAxisType.xlValue}
                If Not chart.HasAxis(axisType) Then Continue For
                Dim axis = DirectCast(chart.Axes(axisType), Axis)
                Dim lineStyle As GridLineStyle = Nothing
                If axis.HasMajorGridlines AndAlso chartStyle.MajorGridlines IsNot Nothing AndAlso chartStyle.MajorGridlines.TryGetValue(axisType, lineStyle) AndAlso lineStyle IsNot Nothing Then
                    lineStyle.ApplyTo(axis.MajorGridlines.Format.Line)
                End If
                If axis.HasMinorGridlines AndAlso chartStyle.MinorGridlines IsNot Nothing AndAlso chartStyle.MinorGridlines.TryGetValue(axisType, lineStyle) AndAlso lineStyle IsNot Nothing Then
                    lineStyle.ApplyTo(axis.MinorGridlines.Format.Line)
                End If
            Next
        End Sub
    End Class
End Namespace
