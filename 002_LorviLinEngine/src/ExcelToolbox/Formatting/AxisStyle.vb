' Captures a chart axis's line format, tick-label style and major and minor tick-mark kinds into a
' serializable style, and writes them back onto another axis. The internal constructor reads a
' live axis. The public constructor builds the style from parts. ApplyToAxis replays the stored
' values onto a target axis.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Formatting

    <Serializable, SerializedIn("StyleLibraryPersistence")>
    Public Class AxisStyle
        Public ChartLineStyle As GridLineStyle
        Public LabelStyle As ChartLabelStyle
        Public MajorTickMarks As MsExcel.XlTickMark
        Public MinorTickMarks As MsExcel.XlTickMark

        Friend Sub New(axis As MsExcel.Axis)
            ChartLineStyle = New GridLineStyle(axis.Format.Line)
            MajorTickMarks = axis.MajorTickMark
            MinorTickMarks = axis.MinorTickMark
            LabelStyle = New ChartLabelStyle(axis.TickLabels)
        End Sub

        Public Sub New(chartLineStyle As GridLineStyle, labelStyle As ChartLabelStyle, majorTickMarks As MsExcel.XlTickMark, minorTickMarks As MsExcel.XlTickMark)
            Me.ChartLineStyle = chartLineStyle
            Me.LabelStyle = labelStyle
            Me.MajorTickMarks = majorTickMarks
            Me.MinorTickMarks = minorTickMarks
        End Sub

        Public Sub ApplyToAxis(axis As MsExcel.Axis)
            ' A missing or non-existent axis is skipped silently, so applying a style to a chart
            ' without that axis does nothing instead of raising a COM error.
            If axis Is Nothing OrElse Not axis.Exists Then Return

            ChartLineStyle.ApplyTo(axis.Format.Line)
            axis.MajorTickMark = MajorTickMarks
            axis.MinorTickMark = MinorTickMarks
            LabelStyle.ApplyToLabel(axis.TickLabels.Font, axis.TickLabels.Format)
        End Sub
    End Class
End Namespace
