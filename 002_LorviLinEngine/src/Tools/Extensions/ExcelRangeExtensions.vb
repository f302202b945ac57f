Imports Microsoft.Office.Interop.Excel

Namespace Tools.Extensions
    Public Module ExcelRangeExtensions

        ''' <summary>
        ''' The workbook that holds the range.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function ParentWorkbook(range As Range) As Workbook
            Return DirectCast(range.Worksheet.Parent, Workbook)
        End Function

        ''' <summary>
        ''' The number of cells of the range, read as CountLarge so that a whole sheet does not overflow.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function TryCount(range As Range) As Long
            Return CLng(range.CountLarge)
        End Function

        ''' <summary>
        ''' The range's value, or Nothing when Excel can't give it (a range being edited, a deleted sheet).
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function TryGetValue(range As Range) As Object
            Try
                Return range.Value
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The text the cell shows; when its column is too narrow for it (Excel shows ####), the
        ''' column is fitted for the reading and given back its width after.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function TextWithAutofit(range As Range) As String
            Dim text As String = CStr(range.Text)
            If String.IsNullOrEmpty(text) OrElse text.Trim("#"c).Length > 0 Then Return text
            Dim width As Object = range.EntireColumn.ColumnWidth
            range.EntireColumn.AutoFit()
            text = CStr(range.Text)
            range.EntireColumn.ColumnWidth = width
            Return text
        End Function

    End Module
End Namespace
