' Stores a range's font settings as an immutable RngFormatItemDTO and converts them to and from
' ExcelToolbox's RngFont. CreateFrom reads ten values from a live RngFont, and the JSON
' constructor restores them by name. ToRngFormatItem delegates to ToRngFont, which builds a new
' RngFont.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    <Newtonsoft.Json.JsonConverter(GetType(JsonConverter.NoConverter))>
    Public Class RngFontDTO
        Inherits RngFormatItemDTO

        ''' <summary>
        ''' Underlined, ThemeFont and OThemeColor are written as enum names; the remaining values
        ''' keep their plain JSON number, boolean or string form.
        ''' </summary>
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property Underlined As Microsoft.Office.Interop.Excel.XlUnderlineStyle
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property ThemeFont As Microsoft.Office.Interop.Excel.XlThemeFont
        ''' <summary>
        ''' The theme values LinkedToTheme, OThemeColor, OTintAndShade and ThemeFont are stored
        ''' beside the explicit Color and Name, so both the themed and the literal settings survive
        ''' a round trip.
        ''' </summary>
        Public ReadOnly Property LinkedToTheme As Boolean
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property OThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
        Public ReadOnly Property OTintAndShade As Double
        Public ReadOnly Property Color As Integer
        Public ReadOnly Property Size As Single
        Public ReadOnly Property Name As String
        Public ReadOnly Property Italic As Boolean
        Public ReadOnly Property Bold As Boolean
        Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngFont

        ''' <summary>
        ''' This parameter order serves only name-based JSON binding; it is not the order that
        ''' RngFont's constructor expects.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(underlined As Microsoft.Office.Interop.Excel.XlUnderlineStyle, themeFont As Microsoft.Office.Interop.Excel.XlThemeFont, linkedToTheme As Boolean, oThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor, oTintAndShade As Double, color As Integer, size As Single, name As String, italic As Boolean, bold As Boolean)
            Me.Underlined = underlined
            Me.ThemeFont = themeFont
            Me.LinkedToTheme = linkedToTheme
            Me.OThemeColor = oThemeColor
            Me.OTintAndShade = oTintAndShade
            Me.Color = color
            Me.Size = size
            Me.Name = name
            Me.Italic = italic
            Me.Bold = bold
        End Sub

        Public Overrides Function ToRngFormatItem() As ExcelToolbox.Formatting.RngFormatItem
            Return Me.ToRngFont()
        End Function

        Public Function ToRngFont() As ExcelToolbox.Formatting.RngFont
            ' Arguments follow RngFont's positional constructor, starting with Size, Italic and
            ' Bold, not the DTO's own order. Italic, Bold and LinkedToTheme are all Boolean, so
            ' swapping two of them would compile and silently change the font.
            Return New ExcelToolbox.Formatting.RngFont(Me.Size, Me.Italic, Me.Bold, Me.Underlined, Me.Name, Me.Color, Me.LinkedToTheme, Me.OThemeColor, Me.OTintAndShade, Me.ThemeFont)
        End Function

        ''' <summary>
        ''' Reads the underscored members _underlined, _color, _size, _name, _italic and _bold
        ''' directly, while ThemeFont, LinkedToTheme, OThemeColor and OTintAndShade are taken
        ''' through their public names. A null source returns Nothing.
        ''' </summary>
        Public Shared Function CreateFrom(rngFont As ExcelToolbox.Formatting.RngFont) As RngFontDTO
            If rngFont Is Nothing Then Return Nothing
            Return New RngFontDTO(rngFont._underlined, rngFont.ThemeFont, rngFont.LinkedToTheme, rngFont.OThemeColor, rngFont.OTintAndShade, rngFont._color, rngFont._size, rngFont._name, rngFont._italic, rngFont._bold)
        End Function
    End Class
End Namespace
