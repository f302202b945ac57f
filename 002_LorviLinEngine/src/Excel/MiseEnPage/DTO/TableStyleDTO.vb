Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
    ''' <summary>
    ''' A theme of the style library as it is saved (JSON): the TableStyle with each format item as
    ''' its DTO.
    ''' </summary>
    <Serializable()>
    <SerializedIn("StyleLibraryPersistence", Method.Json, "")>
    Public Class TableStyleDTO
        Public ReadOnly Property Name As String
        Public ReadOnly Property TemplateFile As String
        Public ReadOnly Property LastModificationDate As String
        Public ReadOnly Property FontDefaut As String
        Public ReadOnly Property FontSizeDefault As Single
        Public ReadOnly Property SmartFormatActions As Dictionary(Of TableStyle.SmartFormatItems, List(Of RngFormatItemDTO))
        Public ReadOnly Property LineStyleList As List(Of LineStyleDTO)
        Public ReadOnly Property BorderFormatList As List(Of LineStyleDTO)
        Public ReadOnly Property ChartBorderList As List(Of LineStyleDTO)
        Public ReadOnly Property InteriorColorList As List(Of RngFormatItemDTO)
        Public ReadOnly Property NumFormatList As List(Of RngFormatItemDTO)
        Public ReadOnly Property FontList As List(Of RngFormatItemDTO)
        Public ReadOnly Property ColumnWidthList As List(Of RngFormatItemDTO)
        Public ReadOnly Property RowHeightList As List(Of RngFormatItemDTO)
        Public ReadOnly Property ChartFormat As ChartStyleDTO

        <JsonConstructor>
        Public Sub New(name As String, templateFile As String, lastModificationDate As String, fontDefaut As String, fontSizeDefault As Single,
                       smartFormatActions As Dictionary(Of TableStyle.SmartFormatItems, List(Of RngFormatItemDTO)),
                       lineStyleList As List(Of LineStyleDTO), borderFormatList As List(Of LineStyleDTO), chartBorderList As List(Of LineStyleDTO),
                       interiorColorList As List(Of RngFormatItemDTO), numFormatList As List(Of RngFormatItemDTO), fontList As List(Of RngFormatItemDTO),
                       columnWidthList As List(Of RngFormatItemDTO), rowHeightList As List(Of RngFormatItemDTO), chartFormat As ChartStyleDTO)
            Me.Name = name
            Me.TemplateFile = templateFile
            Me.LastModificationDate = lastModificationDate
            Me.FontDefaut = fontDefaut
            Me.FontSizeDefault = fontSizeDefault
            Me.SmartFormatActions = If(smartFormatActions, New Dictionary(Of TableStyle.SmartFormatItems, List(Of RngFormatItemDTO)))
            Me.LineStyleList = lineStyleList
            Me.BorderFormatList = borderFormatList
            Me.ChartBorderList = chartBorderList
            Me.InteriorColorList = interiorColorList
            Me.NumFormatList = numFormatList
            Me.FontList = fontList
            Me.ColumnWidthList = columnWidthList
            Me.RowHeightList = rowHeightList
            Me.ChartFormat = chartFormat
        End Sub

        Public Function ToTableStyle() As TableStyle
            Return New TableStyle With {
                .Name = Name,
                .templateFile = TemplateFile,
                .LastModificationDate = LastModificationDate,
                .FontDefaut = FontDefaut,
                .FontSizeDefault = FontSizeDefault,
                .SmartFormatActions = SmartFormatActions.ToDictionary(Function(kvp) kvp.Key, Function(kvp) ToItems(kvp.Value)),
                .LineStyleList = ToLineStyles(LineStyleList),
                .BorderFormatList = ToLineStyles(BorderFormatList),
                .ChartBorderList = ToLineStyles(ChartBorderList),
                .InteriorColorList = ToItems(InteriorColorList),
                .NumFormatList = ToItems(NumFormatList),
                .FontList = ToItems(FontList),
                .ColumnWidthList = ToItems(ColumnWidthList),
                .RowHeightList = ToItems(RowHeightList),
                .ChartFormat = ChartFormat?.ToChartStyle()
            }
        End Function

        Public Shared Function CreateFrom(style As TableStyle) As TableStyleDTO
            If style Is Nothing Then Return Nothing
            Return New TableStyleDTO(style.Name, style.templateFile, style.LastModificationDate, style.FontDefaut, style.FontSizeDefault,
                                     style.SmartFormatActions.ToDictionary(Function(kvp) kvp.Key, Function(kvp) ToDtos(kvp.Value)),
                                     ToLineStyleDtos(style.LineStyleList), ToLineStyleDtos(style.BorderFormatList), ToLineStyleDtos(style.ChartBorderList),
                                     ToDtos(style.InteriorColorList), ToDtos(style.NumFormatList), ToDtos(style.FontList),
                                     ToDtos(style.ColumnWidthList), ToDtos(style.RowHeightList),
                                     If(style.ChartFormat Is Nothing, Nothing, ChartStyleDTO.CreateFrom(style.ChartFormat)))
        End Function

        Private Shared Function ToItems(dtos As List(Of RngFormatItemDTO)) As List(Of RngFormatItem)
            Return If(dtos, New List(Of RngFormatItemDTO)).Select(Function(dto) dto?.ToRngFormatItem()).ToList()
        End Function

        Private Shared Function ToLineStyles(dtos As List(Of LineStyleDTO)) As List(Of LineStyle)
            Return If(dtos, New List(Of LineStyleDTO)).Select(Function(dto) dto?.ToLineStyle()).ToList()
        End Function

        Private Shared Function ToDtos(items As List(Of RngFormatItem)) As List(Of RngFormatItemDTO)
            Return If(items, New List(Of RngFormatItem)).Select(Function(item) RngFormatItemDTO.CreateRngFormatItemDTOFrom(item)).ToList()
        End Function

        Private Shared Function ToLineStyleDtos(items As List(Of LineStyle)) As List(Of LineStyleDTO)
            Return If(items, New List(Of LineStyle)).Select(Function(item) LineStyleDTO.CreateFrom(item)).ToList()
        End Function
    End Class
End Namespace
