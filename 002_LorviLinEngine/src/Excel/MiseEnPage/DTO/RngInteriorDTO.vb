' Holds the fill settings of a range interior as an immutable DTO: theme link, no-fill flag, theme
' color, tint and shade, pattern and a plain color. CreateFrom copies these seven values out of an
' RngInterior, and ToRngFormatItem passes them back in the same order. A round trip through JSON
' therefore recreates an interior with the same values.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.MiseEnPage.DTO.JsonConverter

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<JsonConverter(GetType(NoConverter))>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class RngInteriorDTO
    Inherits RngFormatItemDTO
    Public ReadOnly Property LinkedToTheme As Boolean
    Public ReadOnly Property NoFill As Boolean
    <JsonConverter(GetType(Converters.StringEnumConverter))>
    Public ReadOnly Property OThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor
    Public ReadOnly Property OTintAndShade As Double
    Public ReadOnly Property HasPattern As Boolean
    <JsonConverter(GetType(Converters.StringEnumConverter))>
    Public ReadOnly Property Pattern As Microsoft.Office.Interop.Excel.XlPattern
    Public ReadOnly Property OColor As Double

    ''' <summary>
    ''' Json.NET fills the read-only properties through this constructor, matching each parameter to
    ''' the JSON property of the same name. The properties have no setters, so their values arrive
    ''' only here.
    ''' </summary>
    <JsonConstructor()>
    Public Sub New(linkedToTheme As Boolean, noFill As Boolean, oThemeColor As Microsoft.Office.Interop.Excel.XlThemeColor, oTintAndShade As Double, hasPattern As Boolean, pattern As Microsoft.Office.Interop.Excel.XlPattern, oColor As Double)
        _LinkedToTheme = linkedToTheme
        _NoFill = noFill
        _OThemeColor = oThemeColor
        _OTintAndShade = oTintAndShade
        _HasPattern = hasPattern
        _Pattern = pattern
        _OColor = oColor
    End Sub

    Public Overrides Function ToRngFormatItem() As RngFormatItem
        Return New RngInterior(LinkedToTheme, NoFill, OThemeColor, OTintAndShade, HasPattern, Pattern, OColor)
    End Function

    ''' <summary>
    ''' A Nothing input gives Nothing, so callers must be ready for a null DTO.
    ''' </summary>
    Public Shared Function CreateFrom(rngInterior As RngInterior) As RngInteriorDTO
        If rngInterior Is Nothing Then
            Return Nothing
        End If
        Return New RngInteriorDTO(rngInterior.LinkedToTheme, rngInterior.NoFill, rngInterior.OThemeColor, rngInterior.OTintAndShade, rngInterior.HasPattern, rngInterior.Pattern, rngInterior.OColor)
    End Function

    ''' <summary>
    ''' Fixed per subclass, so every instance of this class reports RngInterior.
    ''' </summary>
    Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngInterior
End Class
End Namespace
