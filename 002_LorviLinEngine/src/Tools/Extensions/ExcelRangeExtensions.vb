Imports System.Runtime.CompilerServices

Namespace Tools.Extensions

    ''' <summary>
    ''' Extension methods for Excel ranges and worksheets: reads that may fail on a protected,
    ''' hidden or too large range come back as a neutral value instead of an exception.
    ''' </summary>
    <HideModuleName>
    Public Module ExcelRangeExtensions

        <Extension>
        Public Function ParentWorkbook(range As MsExcel.Range) As MsExcel.Workbook
            Return DirectCast(range.Worksheet.Parent, MsExcel.Workbook)
        End Function

        ''' <summary>The elements of the range as enumerating it gives them: its cells, or its rows or columns.</summary>
        <Extension>
        Public Function ToList(range As MsExcel.Range) As List(Of MsExcel.Range)
            Dim elements As New List(Of MsExcel.Range)
            For Each element As MsExcel.Range In range
                elements.Add(element)
            Next
            Return elements
        End Function

        ''' <summary>True for a row or column (or all of a range's rows or columns) that is hidden.</summary>
        <Extension>
        Public Function IsHidden(range As MsExcel.Range) As Boolean
            Dim hidden = range.Hidden
            Return TypeOf hidden Is Boolean AndAlso CBool(hidden)
        End Function

        ''' <summary>The number of cells; Integer.MaxValue beyond it, 0 when Excel can't count them.</summary>
        <Extension>
        Public Function TryCount(range As MsExcel.Range) As Integer
            Try
                Return CInt(Math.Min(range.CountLarge, Integer.MaxValue))
            Catch
                Return 0
            End Try
        End Function

        <Extension>
        Public Function IsSingleCell(range As MsExcel.Range) As Boolean
            Return range.TryCount() = 1
        End Function

        ''' <summary>True for a range in one block (one area).</summary>
        <Extension>
        Public Function IsContinuous(range As MsExcel.Range) As Boolean
            Return range.Areas.Count = 1
        End Function

        <Extension>
        Public Function TryGetValue(range As MsExcel.Range) As Object
            Try
                Return range.Value
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Writes the format through NumberFormat, and through NumberFormatLocal when Excel refuses it
        ''' (a format read in the user's language).
        ''' </summary>
        <Extension>
        Public Sub SetNumberFormat(range As MsExcel.Range, numberFormat As Object)
            Try
                range.NumberFormat = numberFormat
            Catch
                range.NumberFormatLocal = numberFormat
            End Try
        End Sub

        ''' <summary>
        ''' The text the cell shows. A column too narrow for a number shows "###": the column is fitted
        ''' for the read, then given back its width.
        ''' </summary>
        <Extension>
        Public Function TextWithAutofit(cell As MsExcel.Range) As String
            Dim text = CStr(cell.Text)
            If String.IsNullOrEmpty(text) OrElse text.Trim("#"c).Length > 0 Then Return text
            Dim column = cell.EntireColumn
            Dim width = column.ColumnWidth
            Try
                column.AutoFit()
                Return CStr(cell.Text)
            Finally
                column.ColumnWidth = width
            End Try
        End Function

        ''' <summary>The local address, or the address when Excel can't give the local one.</summary>
        <Extension>
        Public Function SaferAddressLocal(range As MsExcel.Range) As String
            Try
                Return range.AddressLocal()
            Catch
                Return range.Address()
            End Try
        End Function

        ''' <summary>The address, with its sheet's name when it is not on the sheet of <paramref name="other"/>.</summary>
        <Extension>
        Public Function AddressRelativeTo(range As MsExcel.Range, other As MsExcel.Range, rowAbsolute As Boolean, columnAbsolute As Boolean) As String
            Dim address = range.Address(rowAbsolute, columnAbsolute)
            If other IsNot Nothing AndAlso other.Worksheet Is range.Worksheet Then Return address
            Return $"'{range.Worksheet.NameFormulaCompatible()}'!{address}"
        End Function

        ''' <summary>Selects the range, its sheet activated first; False when Excel refuses.</summary>
        <Extension>
        Public Function SaferSelect(range As MsExcel.Range) As Boolean
            Try
                range.Worksheet.Activate()
                range.Select()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>Inserts <paramref name="count"/> whole rows above the cell and returns them.</summary>
        <Extension>
        Public Function InsertMultipleRowsAbove(cell As MsExcel.Range, count As Integer) As MsExcel.Range
            Dim rows = cell.Worksheet.Range(cell.Worksheet.Rows(cell.Row), cell.Worksheet.Rows(cell.Row + count - 1))
            rows.Insert(MsExcel.XlInsertShiftDirection.xlShiftDown)
            Return cell.Worksheet.Range(cell.Worksheet.Rows(cell.Row - count), cell.Worksheet.Rows(cell.Row - 1))
        End Function

        ''' <summary>Groups the range's rows in the outline and folds them.</summary>
        <Extension>
        Public Sub GroupAndCollapse(range As MsExcel.Range)
            range.EntireRow.Group()
            range.EntireRow.Hidden = True
        End Sub

        ''' <summary>
        ''' The sheet's name as it stands between quotes in a formula: a quote in the name is doubled.
        ''' </summary>
        <Extension>
        Public Function NameFormulaCompatible(worksheet As MsExcel.Worksheet) As String
            Return worksheet.Name.Replace("'", "''")
        End Function

        <Extension>
        Public Function IsVisible(worksheet As MsExcel.Worksheet) As Boolean
            Return worksheet.Visible = MsExcel.XlSheetVisibility.xlSheetVisible
        End Function

        <Extension>
        Public Function TryActivate(worksheet As MsExcel.Worksheet) As Boolean
            Try
                worksheet.Activate()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>The cell the reference names on this sheet; Nothing when it names no single cell.</summary>
        <Extension>
        Public Function TryGetCell(worksheet As MsExcel.Worksheet, reference As String) As MsExcel.Range
            Try
                Dim cellPart = reference.Substring(reference.LastIndexOf("!"c) + 1)
                Dim cell = worksheet.Range(cellPart)
                Return If(cell.TryCount() = 1, cell, Nothing)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' From A1 to the last row and last column holding a value or a formula; the used range when
        ''' the sheet can't be searched, A1 when it is empty.
        ''' </summary>
        <Extension>
        Public Function ApproximateUsedRangeWithData(worksheet As MsExcel.Worksheet) As MsExcel.Range
            Try
                Dim lastRow = worksheet.Cells.Find("*", SearchOrder:=MsExcel.XlSearchOrder.xlByRows, SearchDirection:=MsExcel.XlSearchDirection.xlPrevious, LookIn:=MsExcel.XlFindLookIn.xlFormulas)
                If lastRow Is Nothing Then Return worksheet.Range("A1")
                Dim lastColumn = worksheet.Cells.Find("*", SearchOrder:=MsExcel.XlSearchOrder.xlByColumns, SearchDirection:=MsExcel.XlSearchDirection.xlPrevious, LookIn:=MsExcel.XlFindLookIn.xlFormulas)
                Return worksheet.Range(worksheet.Cells(1, 1), worksheet.Cells(lastRow.Row, lastColumn.Column))
            Catch
                Return worksheet.UsedRange
            End Try
        End Function
    End Module
End Namespace
