' Converts an axis style between the live ExcelToolbox.Formatting.AxisStyle and a form that is
' saved as JSON. CreateFrom builds the DTO by handing the line and label parts to their own DTO
' converters, and ToAxisStyle reverses the trip through those DTOs' conversion methods.
Imports Newtonsoft.Json
Namespace Excel.MiseEnPage.DTO
    <Serializable>
    <LorviLin.Common.Attributes.SerializedIn("StyleLibraryPersistence", LorviLin.Common.Attributes.Method.Json, "")>
    Public Class AxisStyleDTO

        ''' <summary>
        ''' Newtonsoft.Json deserializes through this constructor and matches JSON property names to
        ''' parameter names, so a renamed parameter leaves its value at the default when saved files
        ''' load.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(chartLineStyle As GridLineStyleDTO, labelStyle As ChartLabelStyleDTO, majorTickMarks As Microsoft.Office.Interop.Excel.XlTickMark, minorTickMarks As Microsoft.Office.Interop.Excel.XlTickMark)
            Me.ChartLineStyle = chartLineStyle
            Me.LabelStyle = labelStyle
            Me.MajorTickMarks = majorTickMarks
            Me.MinorTickMarks = minorTickMarks
        End Sub

        Public Property ChartLineStyle As GridLineStyleDTO
        Public Property LabelStyle As MiseEnPage.DTO.ChartLabelStyleDTO

        ''' <summary>
        ''' Tick marks are written as enum member names rather than numbers.
        ''' </summary>
        <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public Property MajorTickMarks As Microsoft.Office.Interop.Excel.XlTickMark
        <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public Property MinorTickMarks As Microsoft.Office.Interop.Excel.XlTickMark

        Public Function ToAxisStyle() As ExcelToolbox.Formatting.AxisStyle
            ' A missing nested DTO passes Nothing to the AxisStyle constructor instead of
            ' throwing.
            Return New ExcelToolbox.Formatting.AxisStyle(ChartLineStyle?.ToGridLineStyle, LabelStyle?.ToChartLabelStyle, MajorTickMarks, MinorTickMarks)
        End Function

        Public Shared Function CreateFrom(axisStyle As ExcelToolbox.Formatting.AxisStyle) As AxisStyleDTO
            If axisStyle Is Nothing Then Return Nothing
            Return New AxisStyleDTO(GridLineStyleDTO.CreateFrom(axisStyle.ChartLineStyle), ChartLabelStyleDTO.CreateFrom(axisStyle.LabelStyle), axisStyle.MajorTickMarks, axisStyle.MinorTickMarks)
        End Function

    End Class
End Namespace
