Imports System.Text.RegularExpressions

Namespace Tools.Excel.FormulaAnalysis

    ''' <summary>
    ''' The regular expressions that find references in an Excel formula (A1 style, localized or not).
    ''' </summary>
    Public Class FormulaRegexBuilder

        Private Const CellPattern As String = "(?<ColumnAbsoluteIndicator>\$?)(?<Column>[A-Za-z]{1,3})(?<RowAbsoluteIndicator>\$?)(?<Row>\d+)"
        Private Const NotBefore As String = "(?<![A-Za-z0-9_.$'\]\\])"
        Private Const NotAfter As String = "(?![A-Za-z0-9_.(!\[])"

        ''' <summary>One cell address (A1, $A1, A$1, $A$1), with the $ markers in their own groups.</summary>
        Public ReadOnly Property SingleCellRegex As New Regex(NotBefore & CellPattern & NotAfter)

        ''' <summary>
        ''' A reference: an optional sheet prefix ('C:\path\[Book.xlsx]Sheet 1'!, [Book.xlsx]Sheet1!, Sheet1:Sheet3!)
        ''' followed by a cell, a range, whole columns or whole rows; or a defined name.
        ''' </summary>
        Public ReadOnly Property PrecedentRegex As New Regex(
            NotBefore &
            "(?:(?:'(?<path>[^'\[\]]*\\)?(?:\[(?<book>[^\]]+)\])?(?<left>(?:[^'\[\]:!]|'')+)(?::(?<right>(?:[^'\[\]:!]|'')+))?'" &
            "|(?:\[(?<book>[^\]]+)\])?(?<left>[A-Za-z_][\w.]*)(?::(?<right>[A-Za-z_][\w.]*))?)!)?" &
            "(?<address>\$?[A-Za-z]{1,3}\$?\d+(?::\$?[A-Za-z]{1,3}\$?\d+)?|\$?[A-Za-z]{1,3}:\$?[A-Za-z]{1,3}|\$?\d+:\$?\d+" &
            "|(?<name>[A-Za-z_\\][\w.]*))" & NotAfter)

        ''' <summary>The start of a function call: its name and the opening parenthesis.</summary>
        Public ReadOnly Property FunctionStartRegex As New Regex("(?<![A-Za-z0-9_.$])[A-Za-z_][\w.]*\(")

        ''' <summary>A text constant between double quotes ("" stands for one quote inside).</summary>
        Public ReadOnly Property StringConstantRegex As New Regex("""(?:[^""]|"""")*""")

    End Class

End Namespace
