' Tracks the progress of an action applied range by range across a workbook. The first
' InitializeIfNeeded call binds to the wait form and adds the TryCount of each worksheet's used
' range to the total. Later calls do nothing while that total is non-zero. SetProgress then
' advances one step per call.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Friend Class RangePrepareWaitFormUpdater
    Inherits PrepareWaitFormUpdaterBase

    Private _numberOfRanges As Int64
    Dim _currentNumber As Int64 = 0

    Public Sub New(report As IPrepareReport, prepareActionType As PrepareActionType)
        MyBase.New(report, prepareActionType)

    End Sub

    Public Sub InitializeIfNeeded(range As Range)
        If _numberOfRanges = 0 Then
            Initialize()

            Dim workbook As Workbook = range.ParentWorkbook
            Dim sheets As Sheets = workbook.Worksheets
            For Each worksheet As Worksheet In sheets
                _numberOfRanges += worksheet.ApproximateUsedRangeWithData.TryCount()
            Next
        End If

    End Sub

    Public Sub SetProgress()
        _currentNumber += 1
        PrepareWaitFormInstance.SetProgress(PrepareActionType, _currentNumber, _numberOfRanges, Report, False)
    End Sub
End Class
End Namespace
