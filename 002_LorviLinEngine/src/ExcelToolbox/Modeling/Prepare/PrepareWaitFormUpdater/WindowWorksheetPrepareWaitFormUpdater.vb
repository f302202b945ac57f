' Tracks the progress of an action that runs once for each sheet in each window of a workbook.
' Both public constructors take the workbook from the given worksheet or window, initialize
' against the wait form, and set the total to windows times worksheets; for example, 2 windows and
' 5 sheets give 10. SetProgress adds one per call.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Friend Class WindowWorksheetPrepareWaitFormUpdater
    Inherits PrepareWaitFormUpdaterBase

    Private _autoIncrementNumber As Long
    Private ReadOnly _maxNumber As Long

    Public Sub New(report As IPrepareReport, worksheet As Worksheet, prepareActionType As PrepareActionType)
        Me.New(report, prepareActionType)
        Dim workbook As Workbook = worksheet.Parent
        _maxNumber = GetNumberOfSheetsAndWindows(workbook)
    End Sub

    Public Sub New(report As IPrepareReport, window As Window, prepareActionType As PrepareActionType)
        Me.New(report, prepareActionType)
        Dim workbook As Workbook = window.Parent
        _maxNumber = GetNumberOfSheetsAndWindows(workbook)
    End Sub

    Public Sub SetProgress()
        _autoIncrementNumber += 1
        PrepareWaitFormInstance.SetProgress(PrepareActionType, _autoIncrementNumber, _maxNumber, Report, False)
    End Sub

    ''' <summary>
    ''' Both public constructors chain here first, so Initialize runs before the total is computed.
    ''' </summary>
    Private Sub New(report As IPrepareReport, prepareActionType As PrepareActionType)
        MyBase.New(report, prepareActionType)
        Initialize()
    End Sub

    Private Shared Function GetNumberOfSheetsAndWindows(workbook As Workbook) As Integer
        Dim windows As Windows = workbook.Windows
        Dim sheets As Sheets = workbook.Worksheets
        Return windows.Count * sheets.Count
    End Function

End Class
End Namespace
