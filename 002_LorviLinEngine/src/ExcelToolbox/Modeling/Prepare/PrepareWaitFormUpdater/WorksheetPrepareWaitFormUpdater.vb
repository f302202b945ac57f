' Reports per-worksheet progress to the shared prepare wait form. InitializeIfNeeded sets up the
' base and takes the sheet total from the worksheet's parent workbook. Each SetProgress advances
' the counter and sends it with that total, and ForceRefresh resends the current count with the
' refresh flag set.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
    Friend Class WorksheetPrepareWaitFormUpdater
        Inherits PrepareWaitFormUpdaterBase

        Private _numberOfSheets As Integer
        Private _currentNumber As Integer = 0

        Public Sub New(report As IPrepareReport,
                       prepareActionType As PrepareActionType)

            MyBase.New(report, prepareActionType)
        End Sub

        Public Sub InitializeIfNeeded(
            worksheet As MsExcel.Worksheet)

            ' A count of zero marks "not yet initialised", so setup repeats only until a nonzero
            ' count is stored.
            If _numberOfSheets = 0 Then
                Initialize()

                Dim workbook = CType(worksheet.Parent, MsExcel.Workbook)

                Dim sheets = workbook.Sheets

                _numberOfSheets = sheets.Count
            End If
        End Sub

        Public Sub SetProgress()
            ' Incremented before reporting, so the first call shows 1 of N.
            _currentNumber += 1

            PrepareWaitFormInstance.SetProgress(PrepareActionType, _currentNumber, _numberOfSheets, Report, False)
        End Sub

        Public Sub ForceRefresh()
            PrepareWaitFormInstance.SetProgress(PrepareActionType, _currentNumber, _numberOfSheets, Report, True)
        End Sub
    End Class
End Namespace
