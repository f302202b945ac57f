' Defines the abstract base for serializable snapshots of range formatting items, plus a factory
' that turns a live RngFormatItem into the matching DTO subclass. Each subclass reports its kind
' through Type and rebuilds the formatting object through ToRngFormatItem. A formatting item can
' therefore be copied into a DTO for JSON persistence and restored later.
Imports log4net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.MiseEnPage.DTO.JsonConverter
Imports LorviLin.Common

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<JsonConverter(GetType(RngFormatItemConverter))>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public MustInherit Class RngFormatItemDTO
    Public Enum RngFormatItemType
        LineStyle
        RngAlignement
        RngBorder
        RngColumnWidth
        RngFont
        RngInterior
        RngNumFormat
        RngRowHeight
    End Enum
    ''' <summary>
    ''' Written to JSON as the enum member name, for example "RngInterior", rather than as its
    ''' number.
    ''' </summary>
    <JsonConverter(GetType(StringEnumConverter))>
    Public MustOverride ReadOnly Property Type As RngFormatItemType
    Public MustOverride Function ToRngFormatItem() As RngFormatItem


    Public Shared Function CreateRngFormatItemDTOFrom(formatItem As RngFormatItem) As RngFormatItemDTO
        If formatItem Is Nothing Then
            Return Nothing
        End If
        ' Matches on the exact runtime type, so a subclass of any listed type falls through to
        ' Case Else and throws. A Nothing input returns Nothing instead of throwing.
        Select Case formatItem.GetType()
            Case GetType(LineStyle)
                Return LineStyleDTO.CreateFrom(formatItem)
            Case GetType(RngAlignment)
                Return RngAlignmentDTO.CreateFrom(formatItem)
            Case GetType(RngBorderItem)
                Return RngBorderItemDTO.CreateFrom(formatItem)
            Case GetType(RngColumnWidth)
                Return RngColumnWidthDTO.CreateFrom(formatItem)
            Case GetType(RngFont)
                Return RngFontDTO.CreateFrom(formatItem)
            Case GetType(RngInterior)
                Return RngInteriorDTO.CreateFrom(formatItem)
            Case GetType(RngNumFormat)
                Return RngNumFormatDTO.CreateFrom(formatItem)
            Case GetType(RngRowHeight)
                Return RngRowHeightDTO.CreateFrom(formatItem)
            Case Else
                Throw New ArgumentException("formatItem")
        End Select
    End Function
End Class
End Namespace
