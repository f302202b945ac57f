' Captures the look of a selected PowerPoint table as a table style, sampling the header, even,
' odd and last rows plus the table background into a TableStyleDTO through the injected row and
' fill style creators. CreateFrom samples the same table twice: once with the main row style
' creator and once with the thumbnail one. It renders the thumbnail from the second sample and
' stores it on the first. Before a DTO is built, inner borders are patched for tables of one to
' three rows, because those tables have no separate rows to sample. The resulting DTO is also
' applied back to the shape, which tags the shape with the style's Id.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class TableStyleCreator
        ''' <summary>
        ''' The first row style creator builds the style that is saved, while the second builds only
        ''' the sample handed to the thumbnail creator.
        ''' </summary>
        Private ReadOnly _rowStyleCreator As IRowStyleCreator
        Private ReadOnly _thumbnailRowStyleCreator As IRowStyleCreator
        Private ReadOnly _thumbnailCreator As ITableStyleThumbnailCreator
        Private ReadOnly _fillStyleCreator As IFillStyleCreator

        Public Sub New(
                rowStyleCreator As IRowStyleCreator,
                thumbnailRowStyleCreator As IRowStyleCreator,
                thumbnailCreator As ITableStyleThumbnailCreator,
                fillStyleCreator As IFillStyleCreator)
            _rowStyleCreator = rowStyleCreator
            _thumbnailRowStyleCreator = thumbnailRowStyleCreator
            _thumbnailCreator = thumbnailCreator
            _fillStyleCreator = fillStyleCreator
        End Sub

        ''' <summary>
        ''' Requires a table shape and otherwise throws ErrorMessageException. The shape is restyled
        ''' with the captured DTO before the TableStyle is returned, so afterwards it carries the
        ''' new style's Id tag.
        ''' </summary>
        Public Function CreateFrom(shape As Shape, name As String) As TableStyle
            AssertShapeIsTable(shape)
            Dim pptTable = shape.Table

            Dim tableStyleDtoResult = GetTableStyleDto(pptTable, _rowStyleCreator)
            Dim tableStyleDtoThumbnail = GetTableStyleDto(pptTable, _thumbnailRowStyleCreator)

            Dim thumbnail = _thumbnailCreator.GetThumbnail(shape, tableStyleDtoThumbnail)
            tableStyleDtoResult.Thumbnail = thumbnail
            tableStyleDtoResult.ApplyTo(shape)
            ' Bytes are read from the DTO only when a thumbnail was produced. VB string comparison
            ' treats Nothing as equal to "", so a Nothing thumbnail also yields Nothing bytes.
            Dim thumbnailAsBytes = If(
                thumbnail <> "",
                TableStyleFileLoader.GetThumbnailAsBytes(tableStyleDtoResult),
                Nothing)
            Return New TableStyle(
                tableStyleDtoResult,
                name,
                OptionSystem.IsAdminOrIntegrator,
                thumbnailAsBytes)
        End Function

        ''' <summary>
        ''' Rows are sampled by count. The header comes from row 1, the even style from row 2 (row 1
        ''' in a one-row table), the odd style from row 3 only when there are four or more rows, and
        ''' the last style from the final row. Example with 3 rows: header is row 1, even and odd
        ''' are both row 2, and last is row 3.
        ''' </summary>
        Private Function GetTableStyleDto(pptTable As Table, rowStyleCreator As IRowStyleCreator) As TableStyleDTO
            Dim rowCount = pptTable.Rows.Count
            Dim headerRowStyle = rowStyleCreator.CreateFrom(pptTable.Rows(1))
            Dim standardEvenRowStyle = rowStyleCreator.CreateFrom(pptTable.Rows(Math.Min(2, rowCount)))

            ' Below four rows the odd style is the very same object as the even style, so a border
            ' edit to one also changes the other.
            Dim standardOddRowStyle = If(
                rowCount >= 4,
                rowStyleCreator.CreateFrom(pptTable.Rows(3)),
                standardEvenRowStyle)

            Dim lastRowStyle = rowStyleCreator.CreateFrom(pptTable.Rows(rowCount))
            Dim backgroundFill = _fillStyleCreator.CreateFrom(pptTable.Background.Fill)
            AdjustInnerBorders(
                rowCount,
                headerRowStyle,
                standardEvenRowStyle,
                standardOddRowStyle,
                lastRowStyle)

            Dim tableStyleDtoResult = New TableStyleDTO(
                headerRowStyle,
                standardEvenRowStyle,
                standardOddRowStyle,
                lastRowStyle,
                backgroundFill)

            Return tableStyleDtoResult
        End Function

        Private Shared Sub AssertShapeIsTable(candidateShape As Shape)
            If candidateShape Is Nothing OrElse Not candidateShape.IsTable() Then
                Throw New ErrorMessageException(Language.Messages.PowerPoint.ShapeManipulation.TableSorter.TableMustBeSelected)
            End If
        End Sub

        ''' <summary>
        ''' Tables of four or more rows are left as sampled. With fewer rows, the sampled styles
        ''' stand in for rows that do not exist, so their inner horizontal borders are replaced. One
        ''' row clears them, two rows copy the header's bottom border, and three rows copy the even
        ''' row's bottom border.
        ''' </summary>
        Private Shared Sub AdjustInnerBorders(
                rowCount As Integer,
                headerRowStyle As RowStyle,
                standardEvenRowStyle As RowStyle,
                standardOddRowStyle As RowStyle,
                lastRowStyle As RowStyle)

            ' Every style here came from row 1, whose top and bottom are the table's outer edges,
            ' so the inner borders become NoBorder in both cell and header cell styles.
            If rowCount = 1 Then
                RemoveRowBorder(headerRowStyle, PpBorderType.ppBorderBottom)
                RemoveRowBorder(standardEvenRowStyle, PpBorderType.ppBorderTop)
                RemoveRowBorder(standardEvenRowStyle, PpBorderType.ppBorderBottom)
                RemoveRowBorder(standardOddRowStyle, PpBorderType.ppBorderTop)
                RemoveRowBorder(standardOddRowStyle, PpBorderType.ppBorderBottom)
                RemoveRowBorder(lastRowStyle, PpBorderType.ppBorderTop)
            ElseIf rowCount = 2 Then
                AdjustRowBorder(standardEvenRowStyle, PpBorderType.ppBorderTop, headerRowStyle)
                AdjustRowBorder(standardEvenRowStyle, PpBorderType.ppBorderBottom, headerRowStyle)
                AdjustRowBorder(standardOddRowStyle, PpBorderType.ppBorderTop, headerRowStyle)
                AdjustRowBorder(standardOddRowStyle, PpBorderType.ppBorderBottom, headerRowStyle)
                AdjustRowBorder(lastRowStyle, PpBorderType.ppBorderTop, headerRowStyle)
            ElseIf rowCount = 3 Then
                ' Even and odd are the same instance here, so these two lines set the same border.
                ' The last row's top then takes the even row's bottom border.
                AdjustRowBorder(standardEvenRowStyle, PpBorderType.ppBorderTop, standardEvenRowStyle)
                AdjustRowBorder(standardOddRowStyle, PpBorderType.ppBorderTop, standardOddRowStyle)
                AdjustRowBorder(lastRowStyle, PpBorderType.ppBorderTop, standardEvenRowStyle)
            End If
        End Sub

        Private Shared Sub RemoveRowBorder(targetStyle As RowStyle, borderType As PpBorderType)
            targetStyle.CellStyle.BordersStyle(borderType) = BorderStyle.NoBorder
            targetStyle.HeaderCellStyle.BordersStyle(borderType) = BorderStyle.NoBorder
        End Sub
        ''' <summary>
        ''' Copies the reference's bottom border, not its border of the same type, into the target's
        ''' given border, for both CellStyle and HeaderCellStyle.
        ''' </summary>
        Private Shared Sub AdjustRowBorder(targetStyle As RowStyle, borderType As PpBorderType, reference As RowStyle)
            targetStyle.CellStyle.BordersStyle(borderType) = reference.CellStyle.BordersStyle(PpBorderType.ppBorderBottom)
            targetStyle.HeaderCellStyle.BordersStyle(borderType) = reference.HeaderCellStyle.BordersStyle(PpBorderType.ppBorderBottom)
        End Sub

    End Class
End Namespace
