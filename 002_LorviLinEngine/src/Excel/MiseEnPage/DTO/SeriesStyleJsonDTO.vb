' Captures the style of a chart series for JSON persistence: data label visibility, font,
' background and border, series border, color index, fill visibility, interior pattern and error
' bar border. Unlike the range format DTOs, it stands alone and has settable properties.
' CreateFrom turns the nested font and border objects into their DTOs, and ToSeriesStyle turns
' them back. The remaining values are copied straight across.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.Charts.SmartFormat.ChartElements

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class SeriesStyleJsonDTO
    Public Property HasDataLabels As ChartElementVisibility
    Public Property Border As BorderStyleDTO
    Public Property DataLabelFont As RngFontDTO
    Public Property DataLabelBackgroundRGB As Integer
    Public Property DataLabelBorder As RngBorderItemDTO
    ''' <summary>
    ''' ColorIndex and FillVisibility are written as enum names. HasDataLabels has no such attribute
    ''' and follows the serializer's own enum setting.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property ColorIndex As XlColorIndex
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property FillVisibility As MsoTriState
    Public Property InteriorPattern As Integer
    Public Property ErrorBarBorder As RngBorderItemDTO

    ''' <summary>
    ''' Parameter order here starts with border and then hasDataLabels, which differs from the
    ''' property order. CreateFrom passes its arguments in this constructor order, while JSON binds
    ''' them by name.
    ''' </summary>
    <Newtonsoft.Json.JsonConstructor()>
    Public Sub New(border As BorderStyleDTO, hasDataLabels As ChartElementVisibility, dataLabelFont As RngFontDTO, dataLabelBackgroundRGB As Integer, dataLabelBorder As RngBorderItemDTO, colorIndex As XlColorIndex, fillVisibility As MsoTriState, interiorPattern As Integer, errorBarBorder As RngBorderItemDTO)
        Me.Border = border
        Me.HasDataLabels = hasDataLabels
        Me.DataLabelFont = dataLabelFont
        Me.DataLabelBackgroundRGB = dataLabelBackgroundRGB
        Me.DataLabelBorder = dataLabelBorder
        Me.ColorIndex = colorIndex
        Me.FillVisibility = fillVisibility
        Me.InteriorPattern = interiorPattern
        Me.ErrorBarBorder = errorBarBorder
    End Sub

    ''' <summary>
    ''' The null-conditional calls leave a target member Nothing when the matching DTO member is
    ''' Nothing. Border is assigned as it is, with no conversion step.
    ''' </summary>
    Public Function ToSeriesStyle() As SeriesStyle
        Dim myResult As New SeriesStyle
        myResult.Border = Me.Border
        myResult.HasDataLabels = Me.HasDataLabels
        myResult.DataLabelFont = Me.DataLabelFont?.ToRngFont
        myResult.DataLabelBackgroundRGB = Me.DataLabelBackgroundRGB
        myResult.DataLabelBorder = Me.DataLabelBorder?.ToRngBorderItem
        myResult.ColorIndex = Me.ColorIndex
        myResult.FillVisibility = Me.FillVisibility
        myResult.InteriorPattern = Me.InteriorPattern
        myResult.ErrorBarBorder = Me.ErrorBarBorder?.ToRngBorderItem
        Return myResult
    End Function

    Public Shared Function CreateFrom(seriesStyle As SeriesStyle) As SeriesStyleJsonDTO
        If seriesStyle Is Nothing Then
            Return Nothing
        End If
        Return New SeriesStyleJsonDTO(seriesStyle.Border, seriesStyle.HasDataLabels, RngFontDTO.CreateFrom(seriesStyle.DataLabelFont), seriesStyle.DataLabelBackgroundRGB, RngBorderItemDTO.CreateFrom(seriesStyle.DataLabelBorder), seriesStyle.ColorIndex, seriesStyle.FillVisibility, seriesStyle.InteriorPattern, RngBorderItemDTO.CreateFrom(seriesStyle.ErrorBarBorder))
    End Function
End Class
End Namespace
