' Renders a table style preview as a base64 string. Font sizes are first scaled down so the
' largest font is at most 16. A temporary standard table of 288 by 144 is then inserted into the
' shapes collection that holds the given shape, and its font emphasis is cleared. The scaled style
' is applied, the table is forced to a 2:1 width-to-height ratio and rendered. The temporary shape
' is deleted in a Finally block, whether or not styling or rendering succeeds.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class TableStyleThumbnailCreator
        Implements ITableStyleThumbnailCreator

#Region "Constants"

        Public Const GalleryThumbnailHeight As Integer = 72
        Public Const GalleryThumbnailWidth As Integer = 144

        Public Const PopupThumbnailHeight As Integer = 72
        Public Const PopupThumbnailWidth As Integer = 144

        ''' <summary>
        ''' Width divided by height, the same 2:1 proportion as TableWidth over TableHeight.
        ''' </summary>
        Private Const ThumbnailRatio As Double = 2
        Private Const TableWidth As Integer = 288
        Private Const TableHeight As Integer = 144

        Private Const MaxFontSize As Integer = 16

#End Region

        Public Function GetThumbnail(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape, ByVal tableStyleDTO As TableStyleDTO) As String Implements ITableStyleThumbnailCreator.GetThumbnail
            Dim shapes As Microsoft.Office.Interop.PowerPoint.Shapes = GetParentShapes(shape)
            Return GetThumbnail(shapes, tableStyleDTO)
        End Function

        Friend Shared Function GetThumbnail(ByVal shapes As Microsoft.Office.Interop.PowerPoint.Shapes, ByVal tableStyleDTO As TableStyleDTO) As String
            Dim tableStyleDTOToUse As TableStyleDTO = GetStyleWithAdjustedFontSizes(tableStyleDTO, MaxFontSize)
            ' The temporary table is created before the Try, so a failure here leaves nothing to
            ' delete.
            Dim tempShape As Microsoft.Office.Interop.PowerPoint.Shape = TableInserter.InsertStandardTable(shapes, TableWidth, TableHeight)
            ' Emphasis is cleared before the style is applied, so only the style decides bold,
            ' italic or underline.
            tempShape.Table.GetCells.ForEach(Sub(c) c.ClearFontEmphasis())
            Try
                tableStyleDTOToUse.ApplyTo(tempShape)
                FixSizeRatio(tempShape)
                Return CreateThumbnail(tempShape)
            Finally
                tempShape.Delete()
            End Try
        End Function

        Private Shared Sub FixSizeRatio(ByVal newTable As Microsoft.Office.Interop.PowerPoint.Shape)
            ' Height 150 gives 300, which is wider than 288, so the width becomes 300. Height 140
            ' gives 280, so the height becomes 288 / 2 = 144.
            Dim oldTableHeight As Double = newTable.Height * ThumbnailRatio
            If oldTableHeight > newTable.Width Then
                newTable.Width = oldTableHeight
            ElseIf oldTableHeight < newTable.Width Then
                newTable.Height = newTable.Width / ThumbnailRatio
            End If
        End Sub

#Region "Get styles with font size adapted to thumbnail"

        Private Shared Function GetStyleWithAdjustedFontSizes(ByVal tableStyleDTO As TableStyleDTO,
                                                              ByVal maxSize As Integer) As TableStyleDTO
            ' A largest font of 32 gives a ratio of 0.5. A largest font of 12 gives about 1.33,
            ' which ApplyFontSizeRatio ignores. A largest size of 0 gives Infinity, which also
            ' leaves the sizes unchanged.
            Dim ratio As Single = maxSize / GetMaxFontSize(tableStyleDTO)
            Return New TableStyleDTO(ApplyFontSizeRatio(tableStyleDTO.HeaderRowStyle, ratio),
                                     ApplyFontSizeRatio(tableStyleDTO.StandardEvenRowStyle, ratio),
                                     ApplyFontSizeRatio(tableStyleDTO.StandardOddRowStyle, ratio),
                                     ApplyFontSizeRatio(tableStyleDTO.LastRowStyle, ratio),
                                     tableStyleDTO.BackgroundFill)
        End Function

        Private Shared Function GetMaxFontSize(ByVal tableStyleDTO As TableStyleDTO) As Single
            Return GetFontSizes(tableStyleDTO.HeaderRowStyle,
                                tableStyleDTO.StandardEvenRowStyle,
                                tableStyleDTO.StandardOddRowStyle,
                                tableStyleDTO.LastRowStyle).Max()
        End Function

        Private Shared Function GetFontSizes(ByVal ParamArray rowStyles As IRowStyle()) As IEnumerable(Of Single)
            ' Gathers header and body font sizes of all four row styles, eight values in total,
            ' for the Max above.
            Return rowStyles.SelectMany(Function(r) GetFontSizes(r.HeaderCellStyle, r.CellStyle))
        End Function

        Private Shared Function GetFontSizes(ByVal ParamArray cellStyles As ICellStyle()) As IEnumerable(Of Single)
            Return cellStyles.Select(Function(c) c.FontStyle.Size)
        End Function

        Private Shared Function ApplyFontSizeRatio(ByVal rowStyle As IRowStyle, ByVal ratio As Single) As IRowStyle
            ' Only the font sizes change; outer borders and RelativeHeight are reused from the
            ' source row style.
            Return New RowStyle() With {.HeaderCellStyle = ApplyFontSizeRatio(rowStyle.HeaderCellStyle, ratio),
                                        .CellStyle = ApplyFontSizeRatio(rowStyle.CellStyle, ratio),
                                        .OuterBordersStyle = rowStyle.OuterBordersStyle,
                                        .RelativeHeight = rowStyle.RelativeHeight}
        End Function

        Private Shared Function ApplyFontSizeRatio(ByVal cellStyle As ICellStyle, ByVal ratio As Single) As ICellStyle
            ' Ratios above 1 would enlarge fonts, so a style whose fonts are already at most 16
            ' keeps its sizes.
            If ratio > 1 Then Return cellStyle
            Dim fontStyle As IFontStyle = cellStyle.FontStyle
            Dim newFontStyle As IFontStyle = fontStyle.WithFontSize(fontStyle.Size * ratio)
            Return cellStyle.CopyAndUpdateFontStyle(newFontStyle)
        End Function

#End Region

        Private Shared Function GetParentShapes(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shapes
            ' Parent is resolved late-bound, so the temporary table goes into the same container
            ' as the given shape.
            Return shape.Parent.Shapes
        End Function

        Private Shared Function CreateThumbnail(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As String
            ' The image is stretched to the fixed 288 by 144 size, which matches the 2:1 ratio set
            ' by FixSizeRatio.
            Dim imageBytes As Byte() = ThumbnailAndScreenShotCreator.CreateThumbnail(shape, SizingMode.Stretch, TableWidth, TableHeight)
            Return Convert.ToBase64String(imageBytes)
        End Function

    End Class

End Namespace
