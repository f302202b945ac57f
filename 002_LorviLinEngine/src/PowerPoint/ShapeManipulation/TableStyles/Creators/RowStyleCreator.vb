' Derives a RowStyle from one PowerPoint table row. The first cell serves as the header cell style
' and a reference cell as the body style, while the row's outer left and right borders are
' captured separately. The two cell styles then have their inner left and right borders adjusted
' by cell count.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class RowStyleCreator
        Implements IRowStyleCreator
#Region "Fields"


        ''' <summary>
        ''' The 1-based column used as the template for non-header cells; smaller rows fall back to
        ''' their last cell.
        ''' </summary>
        Private Const ReferenceColumnIndex = 2

        Private ReadOnly _cellStyleCreator As ICellStyleCreator
        Private ReadOnly _borderStyleCreator As IBorderStyleCreator

#End Region
#Region "Init"

        Public Sub New(ByVal cellStyleCreator As ICellStyleCreator, ByVal borderStyleCreator As IBorderStyleCreator)
            _cellStyleCreator = cellStyleCreator
            _borderStyleCreator = borderStyleCreator
        End Sub

#End Region

        ''' <summary>
        ''' Outer borders are read directly from the cells before AdjustInnerBorders mutates the
        ''' cell styles' border dictionaries, so they are not affected by that adjustment.
        ''' </summary>
        Public Function CreateFrom(ByVal row As Microsoft.Office.Interop.PowerPoint.Row) As RowStyle Implements IRowStyleCreator.CreateFrom
            Dim headerStyle As CellStyle = GetHeaderStyle(row)
            Dim cellStyle As CellStyle = GetCellStyle(row)
            Dim outerBordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle) = GetOuterBordersStyle(row)

            AdjustInnerBorders(row.Cells.Count, headerStyle, cellStyle)

            Dim rowStyle As New RowStyle()
            ' The row's Height in points is stored unchanged as RelativeHeight.
            rowStyle.RelativeHeight = row.Height
            rowStyle.HeaderCellStyle = headerStyle
            rowStyle.CellStyle = cellStyle
            rowStyle.OuterBordersStyle = outerBordersStyle
            Return rowStyle
        End Function

#Region "Style creation"

        Private Function GetHeaderStyle(ByVal row As Microsoft.Office.Interop.PowerPoint.Row) As CellStyle
            Return _cellStyleCreator.CreateFrom(row.Cells(1))
        End Function

        Private Function GetCellStyle(ByVal row As Microsoft.Office.Interop.PowerPoint.Row) As CellStyle
            ' With 5 cells the index is 2. With 1 cell it is 1, so body and header styles come
            ' from the same cell.
            Dim index As Integer = Math.Min(ReferenceColumnIndex, row.Cells.Count)
            Return _cellStyleCreator.CreateFrom(row.Cells(index))
        End Function

        Private Function GetOuterBordersStyle(ByVal row As Microsoft.Office.Interop.PowerPoint.Row) As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
            Dim result As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
            Dim left As Microsoft.Office.Interop.PowerPoint.Cell = row.Cells(1)
            ' Cells is 1-based, so Count is the rightmost cell; in a one-cell row left and right
            ' are the same cell.
            Dim right As Microsoft.Office.Interop.PowerPoint.Cell = row.Cells(row.Cells.Count)
            result(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft) = GetOuterBorder(left, Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft)
            result(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight) = GetOuterBorder(right, Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight)
            Return result
        End Function

        Private Function GetOuterBorder(ByVal cell As Microsoft.Office.Interop.PowerPoint.Cell, ByVal borderType As Microsoft.Office.Interop.PowerPoint.PpBorderType) As BorderStyle
            Dim border As Microsoft.Office.Interop.PowerPoint.LineFormat = cell.Borders(borderType)
            Return _borderStyleCreator.CreateFrom(border)
        End Function

        ''' <summary>
        ''' Rewrites the left and right entries of both styles' BordersStyle dictionaries in place;
        ''' rows of three or more cells are left untouched.
        ''' </summary>
        Private Shared Sub AdjustInnerBorders(ByVal cellsCount As Integer, ByVal headerStyle As CellStyle, ByVal cellStyle As CellStyle)
            If cellsCount = 1 Then
                ' In a single-cell row both side borders are outer borders already kept in
                ' OuterBordersStyle, so the cell styles get NoBorder there.
                RemoveInnerBorders(headerStyle)
                RemoveInnerBorders(cellStyle)
            ElseIf cellsCount = 2 Then
                'Normally if cellsCount = 2, there is only one inner border. We copy it to the other side
                headerStyle.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft) = headerStyle.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight)
                ' In a two-cell row the body cell is column 2, whose left side is the inner
                ' border; its right is outer and gets replaced.
                cellStyle.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight) = cellStyle.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft)
            End If
        End Sub

        Private Shared Sub RemoveInnerBorders(ByVal style As CellStyle)
            style.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft) = BorderStyle.NoBorder
            style.BordersStyle(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight) = BorderStyle.NoBorder
        End Sub

#End Region

    End Class
End Namespace
