' Carries a grid line's color, weight, dash style and visibility in a form Json.NET can store, and
' converts it to and from GridLineStyle.
Imports Microsoft.Office.Core
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
    <Serializable>
    <SerializedIn("StyleLibraryPersistence", Method.Json, "")>
    Public Class GridLineStyleDTO

        Public ReadOnly Property ColorRGB As Integer
        Public ReadOnly Property Weight As Single
        ''' <summary>
        ''' Both enum properties are written and read by member name rather than by number.
        ''' </summary>
        <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public ReadOnly Property DashLineType As MsoLineDashStyle
        <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public ReadOnly Property Visibility As MsoTriState

        ''' <summary>
        ''' The properties are read-only, so this marked constructor is the only way Json.NET can
        ''' fill them.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(colorRGB As Integer, weight As Single, dashLineType As MsoLineDashStyle, visibility As MsoTriState)
            Me.ColorRGB = colorRGB
            Me.Weight = weight
            Me.DashLineType = dashLineType
            Me.Visibility = visibility
        End Sub

        Public Function ToGridLineStyle() As GridLineStyle
            Return New GridLineStyle(ColorRGB, Weight, DashLineType, Visibility)
        End Function

        Public Shared Function CreateFrom(gridLineStyle As GridLineStyle) As GridLineStyleDTO
            ' A missing style maps to Nothing instead of throwing.
            If gridLineStyle Is Nothing Then Return Nothing
            Return New GridLineStyleDTO(gridLineStyle.ColorRGB, gridLineStyle.Weight, gridLineStyle.DashLineType, gridLineStyle.Visibility)
        End Function

    End Class
End Namespace
