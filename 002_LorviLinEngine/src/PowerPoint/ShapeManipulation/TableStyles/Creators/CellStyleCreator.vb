' Builds a serializable CellStyle from one PowerPoint table cell. Fill, font, borders, alignment
' and margins are each delegated to an injected creator. The cell's shape supplies the fill, the
' font of its whole text range, and its text frame for alignment and margins. Borders are gathered
' into a dictionary with one entry per PpBorderType value, each converted by the border creator.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators

    Public Class CellStyleCreator
        Implements ICellStyleCreator

        Private ReadOnly _fontStyleCreator As IFontStyleCreator
        Private ReadOnly _borderStyleCreator As IBorderStyleCreator
        Private ReadOnly _fillStyleCreator As IFillStyleCreator
        Private ReadOnly _alignmentStyleCreator As IAlignmentStyleCreator
        Private ReadOnly _marginStyleCreator As IMarginStyleCreator

        Public Sub New(ByVal fontStyleCreator As IFontStyleCreator, ByVal borderStyleCreator As IBorderStyleCreator, ByVal fillStyleCreator As IFillStyleCreator, ByVal alignmentStyleCreator As IAlignmentStyleCreator, ByVal marginStyleCreator As IMarginStyleCreator)
            _fontStyleCreator = fontStyleCreator
            _borderStyleCreator = borderStyleCreator
            _fillStyleCreator = fillStyleCreator
            _alignmentStyleCreator = alignmentStyleCreator
            _marginStyleCreator = marginStyleCreator
        End Sub

        ''' <summary>
        ''' Font and fill are read from the cell's shape, so the result reflects the cell's
        ''' formatting and not the table's style settings.
        ''' </summary>
        Public Function CreateFrom(ByVal cell As Microsoft.Office.Interop.PowerPoint.Cell) As CellStyle Implements ICellStyleCreator.CreateFrom
            Dim font As Microsoft.Office.Interop.PowerPoint.Font = cell.Shape.TextFrame.TextRange.Font
            Dim fill As Microsoft.Office.Interop.PowerPoint.FillFormat = cell.Shape.Fill

            Dim cellStyle As New CellStyle
            cellStyle.FillStyle = _fillStyleCreator.CreateFrom(fill)
            cellStyle.FontStyle = _fontStyleCreator.CreateFrom(font)
            ' The dictionary built here is later edited in place by the row creator, which
            ' replaces the left and right entries.
            cellStyle.BordersStyle = GetBordersStyle(cell)
            cellStyle.AlignmentStyle = _alignmentStyleCreator.CreateFrom(cell.Shape.TextFrame)
            cellStyle.MarginStyle = _marginStyleCreator.CreateFrom(cell.Shape.TextFrame)
            Return cellStyle
        End Function

        Private Function GetBordersStyle(ByVal cell As Microsoft.Office.Interop.PowerPoint.Cell) As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
            Dim borderStyles As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
            ' Enum.GetValues yields every defined border type, the diagonals included, so the
            ' dictionary is keyed by all of them and not only the four sides.
            Dim borderTypes As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.PpBorderType) = [Enum].GetValues(GetType(Microsoft.Office.Interop.PowerPoint.PpBorderType)).Cast(Of Microsoft.Office.Interop.PowerPoint.PpBorderType)
            For Each borderType As Microsoft.Office.Interop.PowerPoint.PpBorderType In borderTypes
                Dim border As Microsoft.Office.Interop.PowerPoint.LineFormat = cell.Borders(borderType)
                Dim borderStyle As BorderStyle = _borderStyleCreator.CreateFrom(border)
                ' Add throws on a duplicate key, so each border type must come up only once in the
                ' enumeration.
                borderStyles.Add(borderType, borderStyle)
            Next
            Return borderStyles
        End Function
    End Class
End Namespace
