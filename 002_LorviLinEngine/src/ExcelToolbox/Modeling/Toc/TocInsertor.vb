' Builds a table of contents with one row for each visible worksheet other than the selection's
' sheet. Each row holds a HYPERLINK formula that jumps to that sheet. When a heading cell is
' given, a second link beside it shows that cell's text. TryCreateInsertor computes the target
' range and all formulas up front, then Insert writes them, so ImpactedRange is known before
' anything changes. Link targets and names come from CELL formulas that Excel evaluates, not from
' stored text.
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Toc
Public Class TocInsertor

    Private ReadOnly _sheetHeadingCell As String

    ''' <summary>
    ''' The range starts at the selection's top-left cell. It has one row per listed sheet and one
    ''' or two columns.
    ''' </summary>
    Private _impactedRange As Range

    Private _hyperlinks() As String
    Private _headings() As String

    Private ReadOnly Property HasHeadings As Boolean
        Get
            ' A Nothing or empty heading cell gives a one-column table with no heading links.
            Return Not String.IsNullOrEmpty(_sheetHeadingCell)
        End Get
    End Property

    Public ReadOnly Property ImpactedRange As Range
        Get
            Return _impactedRange
        End Get
    End Property

    Private Sub New(ByVal sheetHeadingCell As String)
        _sheetHeadingCell = sheetHeadingCell
    End Sub

    ''' <summary>
    ''' Always returns an insertor. It throws ErrorMessageException when there is no other visible
    ''' sheet.
    ''' </summary>
    Public Shared Function TryCreateInsertor(ByVal range As Range, ByVal sheetHeadingCell As String) As TocInsertor
        Dim insertor = New TocInsertor(sheetHeadingCell)
        insertor.ComputeToc(range)
        Return insertor
    End Function

    Private Sub ComputeToc(ByVal selection As Range)
        Dim firstCell As Range = selection(1, 1)

        ' The sheet receiving the table is excluded, so the workbook needs at least two visible
        ' sheets.
        Dim visibleSheets As ICollection(Of Worksheet) = GetVisibleAndNotActiveWorksheets(firstCell.ParentWorkbook(), selection.Worksheet)
        Dim sheetsCount As Integer = visibleSheets.Count
        If sheetsCount = 0 Then
            Throw New ErrorMessageException(Messages.Instance.Excel.Modeling.Toc.WorkbookMustContainAtLeastTwoVisibleWorksheets)
        End If

        ' For example, three other visible sheets plus a heading cell give a 3-row by 2-column
        ' range.
        Dim impactedRange As Range = firstCell.Resize(sheetsCount, GetNumberOfColumns())
        _impactedRange = impactedRange
        _hyperlinks = visibleSheets.Select(AddressOf BuildHyperlinkTo).ToArray()
        _headings = If(Not HasHeadings, New String() {}, visibleSheets.Select(AddressOf BuildSheetHeading).ToArray())
    End Sub

    Private Shared Function GetVisibleAndNotActiveWorksheets(ByVal workBook As Workbook, ByVal activeSheet As Worksheet) As ICollection(Of Worksheet)
        Return workBook.WorksheetsList().
            Where(Function(worksheet) worksheet IsNot activeSheet AndAlso worksheet.IsVisible()).
            ToList()
    End Function

    Private Function GetNumberOfColumns() As Integer
        Return If(HasHeadings, 2, 1)
    End Function

    Private Shared Function BuildHyperlinkTo(ByVal sheet As Worksheet) As String
        Dim externalAddress As String = GetExternalAddress(sheet)
        Dim addressFormula = GetAddressFormula(externalAddress)
        Dim sheetName = GetSheetName(externalAddress)
        Return GetLinkFormula(addressFormula, sheetName)
    End Function

    Private Shared Function GetExternalAddress(sheet As Worksheet) As String
        ' The whole-sheet reference is qualified with the workbook and sheet. CELL("address") on
        ' it yields the sheet-qualified top-left cell, which "#" turns into an in-workbook link
        ' target.
        Return sheet.Cells.Address(External:=True)
    End Function

    Private Shared Function GetAddressFormula(externalAddress As String) As String
        Return $"CELL(""address"", {externalAddress})"
    End Function

    Private Shared Function GetSheetName(externalAddress As String) As String
        Dim fileName = $"CELL(""filename"", {externalAddress})"
        ' CELL("filename") returns the path, the bracketed file name and then the sheet name. MID
        ' takes everything after "]", with 255 as a length cap.
        Return $"MID({fileName}, FIND(""]"", {fileName}) + 1, 255)"
    End Function

    Private Shared Function GetLinkFormula(address As String, friendlyNameFormula As String) As String
        Return $"=HYPERLINK(""#"" & {address}, {friendlyNameFormula})"
    End Function

    Private Function BuildSheetHeading(ByVal sheet As Worksheet) As String
        Dim externalAddress As String = GetExternalAddress(sheet)
        Dim addressFormula = GetAddressFormula(externalAddress)
        Dim sheetHeading As String = sheet.Range(_sheetHeadingCell).Address(External:=True)
        Dim sheetName = GetSheetName(externalAddress)
        ' Shows the heading cell's text when it is non-empty, otherwise the sheet name.
        Dim friendlyNameFormula = $"IF({sheetHeading}<>"""",{sheetHeading},{sheetName})"

        Return GetLinkFormula(addressFormula, friendlyNameFormula)
    End Function

    Public Sub Insert()
        ' Heading links go in column 1 and plain links in the last column. Both arrays follow the
        ' same sheet order, so row i+1 always refers to the same sheet.
        For i = 0 To _headings.Count - 1
            AddHyperlinkAndKeepCellFormat(_headings(i), ImpactedRange(i + 1, 1))
        Next

        For i = 0 To _hyperlinks.Count - 1
            AddHyperlinkAndKeepCellFormat(_hyperlinks(i), ImpactedRange(i + 1, GetNumberOfColumns()))
        Next
    End Sub

    Private Shared Sub AddHyperlinkAndKeepCellFormat(ByVal hyperlink As String, ByVal cell As Range)

        ' The font is captured before the formula is written and reapplied afterwards, so the cell
        ' keeps its earlier font.
        Dim sheetFont As New CellFont(cell)
        cell.Formula = hyperlink
        sheetFont.Apply(cell)
    End Sub
End Class
End Namespace
