' Tracks which sheets have an active dirty indicator, grouped by the full path of their workbook,
' so callers can ask whether a workbook still has such a sheet. Add and Remove take an untyped
' sheet object and resolve it to a (workbook path, sheet name) pair. They ignore anything that is
' neither a worksheet nor a chart. A workbook key exists only while its set holds at least one
' sheet name, so IsEmpty and ContainsWorkbook can answer from the keys alone.
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging

Namespace ImportExcel.DirtyIndicator
    Public Class DirtySheetAndWorkbookList
        ''' <summary>
        ''' Maps each workbook FullName to the names of its dirty sheets; the HashSet makes repeated
        ''' Add calls for the same sheet harmless.
        ''' </summary>
        Private ReadOnly _dirtySheetsByWorkbook As Dictionary(Of String, HashSet(Of String))

        Public Sub New()
            _dirtySheetsByWorkbook = New Dictionary(Of String, HashSet(Of String))()
        End Sub

        Public Sub Add(activeSheet As Object)
            Dim workbookAndSheet = GetWorkbookPathAndSheetName(activeSheet)
            If IsInvalid(workbookAndSheet) Then Return

            If Not _dirtySheetsByWorkbook.ContainsKey(workbookAndSheet.Item1) Then
                _dirtySheetsByWorkbook(workbookAndSheet.Item1) = New HashSet(Of String)()
            End If
            _dirtySheetsByWorkbook(workbookAndSheet.Item1).Add(workbookAndSheet.Item2)
        End Sub

        Public Sub Remove(activeSheet As Object)
            Dim workbookAndSheet = GetWorkbookPathAndSheetName(activeSheet)
            If IsInvalid(workbookAndSheet) Then Return
            ' A workbook that was never added has nothing to remove.
            If Not _dirtySheetsByWorkbook.ContainsKey(workbookAndSheet.Item1) Then Return

            _dirtySheetsByWorkbook(workbookAndSheet.Item1).Remove(workbookAndSheet.Item2)
            ' Drops the workbook key once its last sheet is gone, which keeps every remaining key
            ' paired with a non-empty set.
            If Not _dirtySheetsByWorkbook(workbookAndSheet.Item1).Any() Then
                _dirtySheetsByWorkbook.Remove(workbookAndSheet.Item1)
            End If
        End Sub

        Public Function ContainsWorkbook(workbook As MsExcel.Workbook) As Boolean
            Return _dirtySheetsByWorkbook.ContainsKey(workbook.FullName)
        End Function

        ''' <summary>
        ''' Removes all of the workbook's sheets at once; Dictionary.Remove ignores a name that is
        ''' not present.
        ''' </summary>
        Public Sub RemoveWorkbook(name As String)
            _dirtySheetsByWorkbook.Remove(name)
        End Sub

        Public Function IsEmpty() As Boolean
            Return Not _dirtySheetsByWorkbook.Any()
        End Function

        ''' <summary>
        ''' Returns (workbook path, sheet name); both stay empty strings when the object is neither
        ''' sheet type, and IsInvalid then rejects the pair.
        ''' </summary>
        Private Shared Function GetWorkbookPathAndSheetName(activeSheet As Object) As (String, String)
            Dim result As (String, String)
            Dim worksheet = TryCast(activeSheet, MsExcel.Worksheet)
            Dim chart = TryCast(activeSheet, MsExcel.Chart)
            Dim sheetName As String = ""
            Dim workbookPath As String = ""

            If worksheet IsNot Nothing Then
                ' The worksheet's Parent is cast to its workbook to read the full path; charts are
                ' handled the same way below.
                Dim worksheetWorkbook = DirectCast(worksheet.Parent, MsExcel.Workbook)
                sheetName = worksheet.Name
                workbookPath = worksheetWorkbook.FullName
            ElseIf chart IsNot Nothing Then
                Dim chartWorkbook = DirectCast(chart.Parent, MsExcel.Workbook)
                sheetName = chart.Name
                workbookPath = chartWorkbook.FullName
            Else
                Log.Warning(String.Format("Excel indicator received {0} when expecting a sheet", TypeName(activeSheet)), Nothing)
            End If

            result = (workbookPath, sheetName)
            Return result
        End Function

        Private Shared Function IsInvalid(workbookAndSheet As (String, String)) As Boolean
            Return String.IsNullOrEmpty(workbookAndSheet.Item1) OrElse String.IsNullOrEmpty(workbookAndSheet.Item2)
        End Function
    End Class
End Namespace
