' Snapshots a range's font formatting so it can be written back later. The constructor reads seven
' Font properties into read-only fields, and Apply assigns them to a range in the same order.
Imports Microsoft.Office.Interop

Namespace Tools.Excel
    Public Class CellFont
        Private ReadOnly _fontName As Object
        Private ReadOnly _fontSize As Object
        Private ReadOnly _fontBold As Object
        Private ReadOnly _fontItalic As Object
        Private ReadOnly _fontUnderline As Object
        Private ReadOnly _fontColor As Object
        Private ReadOnly _fontBackground As Object

        Public Sub New(cell As MsExcel.Range)
            With cell.Font
                _fontName = .Name
                _fontSize = .Size
                _fontBold = .Bold
                _fontItalic = .Italic
                _fontUnderline = .Underline
                _fontColor = .Color
                _fontBackground = .Background
            End With
        End Sub

        ''' <summary>
        ''' Values are kept as Object and assigned back without conversion, so whatever Excel
        ''' returned when the constructor read them is passed through unchanged.
        ''' </summary>
        Public Sub Apply(cell As MsExcel.Range)
            With cell.Font
                .Name = _fontName
                .Size = _fontSize
                .Bold = _fontBold
                .Italic = _fontItalic
                .Underline = _fontUnderline
                .Color = _fontColor
                .Background = _fontBackground
            End With
        End Sub

    End Class
End Namespace
