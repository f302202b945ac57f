' Stores a complete line style as JSON: interior, main font, font for other columns, alignment,
' borders and row height, plus name, super tip and picture name. CreateFrom walks a LineStyle and
' wraps each part in its own DTO. ToLineStyle reverses that, asking each part's DTO for its engine
' object. The class is one kind of RngFormatItemDTO, and RngFormatItemConverter recognizes it by
' the Type text LineStyle.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Excel.MiseEnPage.DTO.JsonConverter
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
    <SerializedIn("StyleLibraryPersistence", Method.Json, "")>
    <Newtonsoft.Json.JsonConverter(GetType(NoConverter))>
    <Serializable>
    Public Class LineStyleDTO
        Inherits RngFormatItemDTO

        Public ReadOnly Property InteriorDTO As RngInteriorDTO
        Public ReadOnly Property Font As RngFontDTO
        Public ReadOnly Property FontDTOOtherColumns As RngFontDTO
        Public ReadOnly Property Align As RngAlignmentDTO
        Public ReadOnly Property Borders As List(Of RngBorderItemDTO)
        Public ReadOnly Property Name As String
        Public ReadOnly Property SuperTip As String
        Public ReadOnly Property RowHeight As RngRowHeightDTO
        Public ReadOnly Property PictureName As String

        <JsonConstructor>
        Public Sub New(interiorDTO As RngInteriorDTO, font As RngFontDTO, fontDTOOtherColumns As RngFontDTO, align As RngAlignmentDTO, borders As List(Of RngBorderItemDTO), name As String, superTip As String, rowHeight As RngRowHeightDTO, pictureName As String)
            Me.InteriorDTO = interiorDTO
            Me.Font = font
            Me.FontDTOOtherColumns = fontDTOOtherColumns
            Me.Align = align
            Me.Borders = borders
            Me.Name = name
            Me.SuperTip = superTip
            Me.RowHeight = rowHeight
            Me.PictureName = pictureName
        End Sub

        Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.LineStyle

        Public Overrides Function ToRngFormatItem() As RngFormatItem
            Return ToLineStyle()
        End Function

        Public Function ToLineStyle() As LineStyle

            ' Each part uses ?. so a missing part stays Nothing. A Nothing border list stays
            ' Nothing, and Nothing entries inside it stay Nothing entries. The interior comes back
            ' as a general RngFormatItem and is DirectCast to RngInterior.
            Return New LineStyle(DirectCast(InteriorDTO?.ToRngFormatItem(), RngInterior), Font?.ToRngFont(), FontDTOOtherColumns?.ToRngFont(), Align?.ToRngAlignment(), Borders?.Select(Function(b) b?.ToRngBorderItem()).ToList(), Name, SuperTip, RowHeight?.ToRngRowHeight(), PictureName)
        End Function

        Public Shared Function CreateFrom(lineStyle As LineStyle) As LineStyleDTO
            If lineStyle Is Nothing Then Return Nothing

            Return New LineStyleDTO(RngInteriorDTO.CreateFrom(DirectCast(lineStyle.Interior, RngInterior)), RngFontDTO.CreateFrom(lineStyle.Font), RngFontDTO.CreateFrom(lineStyle.fontOtherColumns), RngAlignmentDTO.CreateFrom(lineStyle.Align), ToRngBorderItemDtos(lineStyle.Borders), lineStyle.Name, lineStyle.SuperTip, RngRowHeightDTO.CreateFrom(lineStyle.RowHeight), lineStyle.PictureName)
        End Function

        Private Shared Function ToRngBorderItemDtos(rngBorderItems As List(Of RngBorderItem)) As List(Of RngBorderItemDTO)
            ' A Nothing border list yields Nothing here before ToSaferList runs. Otherwise, each
            ' border goes through RngBorderItemDTO.CreateFrom.
            Dim rngBorders = rngBorderItems?.Select(Function(b) RngBorderItemDTO.CreateFrom(b))
            Return rngBorders.ToSaferList()
        End Function
    End Class
End Namespace
