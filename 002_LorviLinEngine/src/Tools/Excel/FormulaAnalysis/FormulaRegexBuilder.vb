Imports System.Text.RegularExpressions

Namespace Tools.Excel.FormulaAnalysis
    ''' <summary>
    ''' The patterns that find references in an A1 formula: a single cell with its $ markers, and a
    ''' whole reference with its book, path and sheet (or 3-D sheet span) in front of a cell, a
    ''' range, whole columns or whole rows.
    ''' </summary>
    Public Class FormulaRegexBuilder
        Private Const NotInsideAName As String = "(?<![\w.$\]!:'])"
        Private Const NotFollowedByAName As String = "(?![\w(])"
        Private Const Cell As String = "\$?[A-Za-z]{1,3}\$?\d+"
        Private Const Area As String = "(?:" & Cell & "(?::" & Cell & ")?|\$?[A-Za-z]{1,3}:\$?[A-Za-z]{1,3}|\$?\d+:\$?\d+)"
        Private Const QuotedPrefix As String = "'(?<path>[^'\[]*?)(?:\[(?<book>[^\]]+)\])?(?<left>[^':!]+)(?::(?<right>[^'!]+))?'!"
        Private Const PlainPrefix As String = "(?:\[(?<book>[^\]]+)\])?(?<left>[A-Za-z_][\w.]*)(?::(?<right>[A-Za-z_][\w.]*))?!"

        ''' <summary>
        ''' One cell, such as $B$2; the groups ColumnAbsoluteIndicator and RowAbsoluteIndicator hold
        ''' its $ markers.
        ''' </summary>
        Public ReadOnly Property SingleCellRegex As New Regex(
            NotInsideAName & "(?<ColumnAbsoluteIndicator>\$)?[A-Za-z]{1,3}(?<RowAbsoluteIndicator>\$)?\d+" & NotFollowedByAName)

        ''' <summary>
        ''' A reference with its optional prefix; the groups path, book, left and right hold the
        ''' parts of the prefix.
        ''' </summary>
        Public ReadOnly Property ReferenceRegex As New Regex(
            NotInsideAName & "(?:" & QuotedPrefix & "|" & PlainPrefix & ")?" & Area & NotFollowedByAName)
    End Class
End Namespace
