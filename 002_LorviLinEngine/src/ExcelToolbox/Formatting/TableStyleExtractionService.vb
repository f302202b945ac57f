Imports System.IO
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' Reads a theme (TableStyle) from its template workbook. The template has the layout that
    ''' the sample document fills (SampleDocumentCreator): on each worksheet of presets, a preset
    ''' every few lines from line 8, numbered "1)", "2)"... in column F and shown from column G;
    ''' the smart format sample table in F9:H21.
    ''' </summary>
    Public Class TableStyleExtractionService
        Private Const SmartFormatSheetIndex As Integer = 3
        Private Const LineStylesSheetIndex As Integer = 4
        Private Const NumFormatsSheetIndex As Integer = 5
        Private Const InteriorColorsSheetIndex As Integer = 6
        Private Const FontsSheetIndex As Integer = 7
        Private Const BordersSheetIndex As Integer = 8
        Private Const RowsAndColumnsSheetIndex As Integer = 9
        Private Const FirstContentLine As Integer = 8
        Private Const FColumn As Integer = 6

        ''' <summary>Opens the template read-only, reads it and closes it; Nothing when it can't be read.</summary>
        Public Function ExtractTableStyleFromFile(file As FileInfo) As TableStyle
            Dim workbook As Workbook = Nothing
            Try
                workbook = Engine.Excel.Application.Workbooks.Open(file.FullName, ReadOnly:=True)
                Return ExtractTableStyleFromWorkbook(file.Name, workbook)
            Catch ex As Exception
                LorviLin.Common.Logging.Log.Error("Excel theme: couldn't read " & file.FullName, ex)
                Return Nothing
            Finally
                workbook?.Close(SaveChanges:=False)
            End Try
        End Function

        Public Shared Function ExtractTableStyleFromWorkbook(templateFileName As String, workbook As Workbook) As TableStyle
            Dim sheets As New List(Of Worksheet)
            For Each sheet As Object In workbook.Worksheets
                If TypeOf sheet Is Worksheet Then sheets.Add(CType(sheet, Worksheet))
            Next
            Dim normalFont As Font = workbook.Styles("Normal").Font
            Dim style As New TableStyle With {
                .Name = Path.GetFileNameWithoutExtension(templateFileName),
                .templateFile = templateFileName,
                .LastModificationDate = DateTime.Now.ToString(),
                .FontDefaut = CStr(normalFont.Name),
                .FontSizeDefault = CSng(normalFont.Size)
            }
            style.ChartFormat.FontDefaut = style.FontDefaut
            style.ChartFormat.FontDefaultSize = style.FontSizeDefault
            If sheets.Count > SmartFormatSheetIndex Then ReadSmartFormat(sheets(SmartFormatSheetIndex), style)
            If sheets.Count > LineStylesSheetIndex Then style.LineStyleList = ReadLineStyles(sheets(LineStylesSheetIndex), 3)
            If sheets.Count > NumFormatsSheetIndex Then style.NumFormatList = ReadPresets(sheets(NumFormatsSheetIndex), Function(cell) New RngNumFormat(cell))
            If sheets.Count > InteriorColorsSheetIndex Then style.InteriorColorList = ReadPresets(sheets(InteriorColorsSheetIndex), Function(cell) New RngInterior(cell))
            If sheets.Count > FontsSheetIndex Then style.FontList = ReadPresets(sheets(FontsSheetIndex), Function(cell) New RngFont(cell))
            If sheets.Count > BordersSheetIndex Then style.BorderFormatList = ReadLineStyles(sheets(BordersSheetIndex), 3)
            If sheets.Count > RowsAndColumnsSheetIndex Then ReadRowsAndColumns(sheets(RowsAndColumnsSheetIndex), style)
            Return style
        End Function

        ''' <summary>The sample table F9:H21: first line, second, third, other lines, last line, first column and the others.</summary>
        Private Shared Sub ReadSmartFormat(sheet As Worksheet, style As TableStyle)
            Dim table = sheet.Range("F9", "H21")
            Dim lastRow = table.Rows.Count
            style.SmartFormatActions(TableStyle.SmartFormatItems.FirstLine) = LineOf(table.Rows(1))
            style.SmartFormatActions(TableStyle.SmartFormatItems.SecondLine) = LineOf(table.Rows(2))
            style.SmartFormatActions(TableStyle.SmartFormatItems.ThirdLine) = LineOf(table.Rows(3))
            style.SmartFormatActions(TableStyle.SmartFormatItems.OtherLines) = LineOf(table.Rows(4))
            style.SmartFormatActions(TableStyle.SmartFormatItems.lastLine) = LineOf(table.Rows(lastRow))
            style.SmartFormatActions(TableStyle.SmartFormatItems.FirstColumn) = New List(Of RngFormatItem) From {New RngColumnWidth(CType(table.Columns(1), Microsoft.Office.Interop.Excel.Range))}
            style.SmartFormatActions(TableStyle.SmartFormatItems.OtherColumns) = New List(Of RngFormatItem) From {New RngColumnWidth(CType(table.Columns(2), Microsoft.Office.Interop.Excel.Range)), New RngNumFormat(CType(table.Cells(4, 2), Microsoft.Office.Interop.Excel.Range))}
        End Sub

        Private Shared Function LineOf(row As Range) As List(Of RngFormatItem)
            Return New List(Of RngFormatItem) From {ReadLineStyle(row, "")}
        End Function

        Private Shared Function ReadLineStyle(line As Range, name As String) As LineStyle
            Dim firstCell As Range = line.Cells(1, 1)
            Dim otherCell As Range = line.Cells(1, Math.Min(2, line.Columns.Count))
            Return New LineStyle(New RngInterior(firstCell), New RngFont(firstCell), New RngFont(otherCell), New RngAlignment(line),
                                 RngBorderItem.GetBorderItems(line), name, name, New RngRowHeight(line), Nothing)
        End Function

        ''' <summary>A line style every <paramref name="linesPerPreset"/> lines, shown in G:H, named in column G of the next line.</summary>
        Private Shared Function ReadLineStyles(sheet As Worksheet, linesPerPreset As Integer) As List(Of LineStyle)
            Dim result As New List(Of LineStyle)
            Dim line = FirstContentLine
            While IsNumbered(sheet, line)
                Dim name = CStr(sheet.Cells(line + 1, FColumn + 1).Text)
                result.Add(ReadLineStyle(sheet.Range($"G{line}", $"H{line + 1}"), name))
                line += linesPerPreset
            End While
            Return result
        End Function

        ''' <summary>One preset every other line, read from its cell in column G.</summary>
        Private Shared Function ReadPresets(sheet As Worksheet, read As Func(Of Range, RngFormatItem)) As List(Of RngFormatItem)
            Dim result As New List(Of RngFormatItem)
            Dim line = FirstContentLine
            While IsNumbered(sheet, line)
                result.Add(read(sheet.Range($"G{line}")))
                line += 2
            End While
            Return result
        End Function

        ''' <summary>Column widths: every other column from G, numbered on line 8; row heights: every third line from 20, numbered in F one line above.</summary>
        Private Shared Sub ReadRowsAndColumns(sheet As Worksheet, style As TableStyle)
            Dim column = FColumn
            While Not String.IsNullOrWhiteSpace(CStr(sheet.Cells(FirstContentLine, column).Text))
                style.ColumnWidthList.Add(New RngColumnWidth(CType(sheet.Columns(column + 1), Range)))
                column += 2
            End While
            Dim line = 19
            While IsNumbered(sheet, line)
                style.RowHeightList.Add(New RngRowHeight(CType(sheet.Rows(line + 1), Range)))
                line += 3
            End While
        End Sub

        Private Shared Function IsNumbered(sheet As Worksheet, line As Integer) As Boolean
            Return CStr(sheet.Cells(line, FColumn).Text).Trim().EndsWith(")")
        End Function
    End Class
End Namespace
