Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.IntegratorTools
    Public Class FontReplacer

        ''' <summary>
        '''     replace font to all cells and texts on the workbook
        ''' </summary>
        Public Shared Sub ReplaceFont(name As String)
            Dim wb As MsExcel.Workbook = Engine.Excel.Application.ActiveWorkbook

            'font in WS
            For Each ws As MsExcel.Worksheet In wb.Worksheets
                ' Setting the font on ws.Cells covers every cell of the sheet, not only the used
                ' range.
                ws.Cells.Font.Name = name
                For Each co As MsExcel.ChartObject In ws.ChartObjects
                    co.Chart.ChartArea.Format.TextFrame2.TextRange.Font.Name = name
                Next
            Next

            'font in CH
            For Each ch As MsExcel.Chart In Engine.Excel.Application.ActiveWorkbook.Charts
                ch.ChartArea.Format.TextFrame2.TextRange.Font.Name = name
            Next

            'font in normal style
            wb.Styles("Normal").Font.Name = name
        End Sub

    End Class
End Namespace
