' Converts a chart label style between the live ExcelToolbox.Formatting.ChartLabelStyle and a form
' that is saved as JSON. CreateFrom hands the font, the border and both visibility settings to
' their own DTO converters, and copies the background and color index unchanged. ToChartLabelStyle
' runs those parts back through the DTOs' conversion methods. A style of Nothing converts to
' Nothing.
Imports Newtonsoft.Json
Namespace Excel.MiseEnPage.DTO
    <Serializable>
    <LorviLin.Common.Attributes.SerializedIn("StyleLibraryPersistence", LorviLin.Common.Attributes.Method.Json, "")>
    Public Class ChartLabelStyleDTO

        ''' <summary>
        ''' Newtonsoft.Json builds instances through this constructor and binds JSON properties to
        ''' parameters by name.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(font As RngFontDTO, border As RngBorderItemDTO, background As Integer, colorIndex As Microsoft.Office.Interop.Excel.XlColorIndex, fillVisibility As ShapeVisibilityDTO, lineVisibility As ShapeVisibilityDTO)
            Me.Font = font
            Me.Border = border
            Me.Background = background
            Me.ColorIndex = colorIndex
            Me.FillVisibility = fillVisibility
            Me.LineVisibility = lineVisibility
        End Sub

        Public Property Font As RngFontDTO
        Public Property Border As RngBorderItemDTO
        Public Property Background As Integer
        ''' <summary>
        ''' The color index is stored by enum member name, while Background stays a plain number.
        ''' </summary>
        <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public Property ColorIndex As Microsoft.Office.Interop.Excel.XlColorIndex
        Public Property FillVisibility As ShapeVisibilityDTO
        Public Property LineVisibility As ShapeVisibilityDTO

        Public Function ToChartLabelStyle() As ExcelToolbox.Formatting.ChartLabelStyle
            ' The style is filled by property assignment after construction, and any nested DTO
            ' left Nothing leaves its matching property Nothing.
            Dim style As New ExcelToolbox.Formatting.ChartLabelStyle
            style.Font = Font?.ToRngFont
            style.Border = Border?.ToRngBorderItem
            style.Background = Background
            style.ColorIndex = ColorIndex
            style.FillVisibility = FillVisibility?.ToShapeVisibility
            style.LineVisibility = LineVisibility?.ToShapeVisibility
            Return style
        End Function

        Public Shared Function CreateFrom(chartLabelStyle As ExcelToolbox.Formatting.ChartLabelStyle) As ChartLabelStyleDTO
            If chartLabelStyle Is Nothing Then Return Nothing
            Return New ChartLabelStyleDTO(
                RngFontDTO.CreateFrom(chartLabelStyle.Font),
                RngBorderItemDTO.CreateFrom(chartLabelStyle.Border),
                chartLabelStyle.Background,
                chartLabelStyle.ColorIndex,
                ShapeVisibilityDTO.CreateFrom(chartLabelStyle.FillVisibility),
                ShapeVisibilityDTO.CreateFrom(chartLabelStyle.LineVisibility)
            )
        End Function

    End Class
End Namespace
