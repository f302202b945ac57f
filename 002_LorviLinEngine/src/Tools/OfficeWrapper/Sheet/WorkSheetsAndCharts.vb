' Takes a snapshot of an Excel Sheets collection, wrapping every worksheet and chart once at
' construction. Sheets that are added or deleted in Excel later are not reflected.
Namespace Tools.OfficeWrapper.Sheet
    Public Class WorkSheetsAndCharts
        Implements IEnumerable(Of ISheet)

        Private ReadOnly _sheets As List(Of ISheet)

        Public Sub New(sheets As Microsoft.Office.Interop.Excel.Sheets)
            _sheets = GetList(sheets)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As ISheet
            Get
                ' The indexer is 1-based, like Excel. Index 1 reads _sheets(0), and index 0 throws
                ' ArgumentOutOfRangeException.
                Return _sheets(index - 1)
            End Get
        End Property

        Private Shared Function GetList(sheets As Microsoft.Office.Interop.Excel.Sheets) As List(Of ISheet)
            Dim resultList As New List(Of ISheet)
            For Each sheet As Object In sheets
                ' An unsupported sheet type makes Wrap throw, which aborts construction.
                resultList.Add(SheetWrapper.Wrap(sheet))
            Next
            Return resultList
        End Function

        Private Function GetEnumerator() As IEnumerator(Of ISheet) Implements IEnumerable(Of ISheet).GetEnumerator
            Return _sheets.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
