' Stores one border definition of a range as an immutable RngFormatItemDTO and converts it to and
' from ExcelToolbox's RngBorderItem. CreateFrom reads the seven border values from a live item,
' and the JSON constructor restores them by name. ToRngFormatItem delegates to ToRngBorderItem,
' which builds a fresh RngBorderItem.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    <Newtonsoft.Json.JsonConverter(GetType(JsonConverter.NoConverter))>
    Public Class RngBorderItemDTO
        Inherits RngFormatItemDTO

        ''' <summary>
        ''' Index, Weight and LineStyle carry StringEnumConverter, so they are written as enum
        ''' names.
        ''' </summary>
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property Index As Microsoft.Office.Interop.Excel.XlBordersIndex
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property Weight As Microsoft.Office.Interop.Excel.XlBorderWeight
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property LineStyle As Microsoft.Office.Interop.Excel.XlLineStyle
        ''' <summary>
        ''' Color, LinkedToTheme, ThemeColor and TintAndShade carry no converter, so ThemeColor is
        ''' written as its numeric enum value, unlike the three enums above.
        ''' </summary>
        Public ReadOnly Property Color As Integer
        Public ReadOnly Property LinkedToTheme As Boolean
        Public ReadOnly Property ThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
        Public ReadOnly Property TintAndShade As Double
        Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngBorder

        ''' <summary>
        ''' The last four parameters share names with their properties. Since VB is
        ''' case-insensitive, a bare name in the body means the parameter and Me. selects the
        ''' property, as in Me.Color = Color.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(index As Microsoft.Office.Interop.Excel.XlBordersIndex, weight As Microsoft.Office.Interop.Excel.XlBorderWeight, lineStyle As Microsoft.Office.Interop.Excel.XlLineStyle, Color As Integer, LinkedToTheme As Boolean, ThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor, TintAndShade As Double)
            Me.Index = index
            Me.Weight = weight
            Me.LineStyle = lineStyle
            Me.Color = Color
            Me.LinkedToTheme = LinkedToTheme
            Me.ThemeColor = ThemeColor
            Me.TintAndShade = TintAndShade
        End Sub

        Public Overrides Function ToRngFormatItem() As ExcelToolbox.Formatting.RngFormatItem
            Return ToRngBorderItem()
        End Function

        Public Function ToRngBorderItem() As ExcelToolbox.Formatting.RngBorderItem
            ' Values are passed positionally to RngBorderItem's constructor, index first and tint
            ' and shade last, so this order must track that constructor's signature.
            Return New ExcelToolbox.Formatting.RngBorderItem(Index, Weight, LineStyle, Color, LinkedToTheme, ThemeColor, TintAndShade)
        End Function

        ''' <summary>
        ''' Returns Nothing for a null source. The lower-case lineStyle resolves to the same member
        ''' as LineStyle, because VB ignores case.
        ''' </summary>
        Public Shared Function CreateFrom(rngBorderItem As ExcelToolbox.Formatting.RngBorderItem) As RngBorderItemDTO
            If rngBorderItem Is Nothing Then Return Nothing
            Return New RngBorderItemDTO(rngBorderItem.Index, rngBorderItem.Weight, rngBorderItem.lineStyle, rngBorderItem.Color, rngBorderItem.LinkedToTheme, rngBorderItem.ThemeColor, rngBorderItem.TintAndShade)
        End Function
    End Class
End Namespace
