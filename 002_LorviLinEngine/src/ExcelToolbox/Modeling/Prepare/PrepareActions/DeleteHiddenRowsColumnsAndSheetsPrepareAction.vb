' Removes hidden content from each worksheet it is given. A sheet that is not visible is deleted
' whole. On a visible sheet, the hidden rows and columns inside the approximate used range are
' deleted instead. One instance keeps a single report and a worksheet-based progress updater
' across calls, so the counts add up over every sheet processed. Rows and columns are each handled
' in two passes: first every hidden one is unhidden and its index recorded, then the recorded
' indexes are deleted with an offset that allows for earlier deletions shifting later ones up or
' left.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
  Friend Class DeleteHiddenRowsColumnsAndSheetsPrepareAction
          Inherits PrepareAction(Of Worksheet)
    Private Const ActionType As PrepareActionType = PrepareActionType.DeleteHiddenRowsColumnsAndSheets

    Private ReadOnly _prepareWaitFormUpdater As WorksheetPrepareWaitFormUpdater
    ''' <summary>
    ''' Shared by the updater and every Prepare call, so its counters cover the whole run rather
    ''' than one sheet.
    ''' </summary>
    Private ReadOnly _report As New DeleteHiddenRowsColumnsAndSheetsReport

    Friend Overrides ReadOnly Property CheckRange As Boolean
      Get
        Return True
      End Get
    End Property

    Friend Overrides ReadOnly Property Description As String
      Get
        Return Messages.Instance.Excel.Modeling.Clean.CleanAction.DeleteHiddenRowsColumnsAndSheetsDescription
      End Get
    End Property

    Public Sub New()
      _prepareWaitFormUpdater = New WorksheetPrepareWaitFormUpdater(_report, PrepareActionType.DeleteHiddenRowsColumnsAndSheets)
    End Sub

    Protected Overrides Sub Prepare(ByVal worksheet As Worksheet)
      _prepareWaitFormUpdater.InitializeIfNeeded(worksheet)

      ' Both hidden and very hidden states differ from xlSheetVisible, so either one sends the
      ' sheet to deletion.
      Dim visibility As XlSheetVisibility = worksheet.Visible
      If visibility <> XlSheetVisibility.xlSheetVisible Then
        Dim app = worksheet.Application
        ' The currently active sheet is captured so TryRemoveSheet can reactivate it after
        ' activating the hidden sheet.
        Dim activeSh As Worksheet = app.ActiveSheet
        TryRemoveSheet(worksheet, visibility, activeSh)
      Else
        Dim selection As Range = worksheet.ApproximateUsedRangeWithData
        Dim counter As Integer = 0
        ' Indexes are gathered first and deleted afterwards, so the enumeration runs over the
        ' original range and is not disturbed by rows being removed under it.
        Dim indexesToDelete As New List(Of Integer)

        'HELP TO ACCELERATE THE DELETE OF ROWS AND COLUMNS
        For Each row As Range In selection.EntireRow.Rows
          If row.Hidden Then
            TryDeleteRow(row, indexesToDelete)
          End If
        Next

        ' Rows are enumerated top to bottom, so the indexes are ascending. For example, hidden
        ' rows 3, 5 and 8 are deleted at 3, then 5-1=4, then 8-2=6, and each time this hits the
        ' original row.
        For Each rowIndex As Integer In indexesToDelete
          TryDeleteRowData(worksheet, rowIndex, counter)
        Next

        ' The offset restarts because deleting rows does not move column numbers; columns need
        ' their own count.
        counter = 0
        indexesToDelete.Clear()
        For Each column As Range In selection.EntireColumn.Columns
          If column.Hidden Then
            TryDeleteColumn(indexesToDelete, column)
          End If
        Next

        For Each columnIndex As Integer In indexesToDelete
          TryDeleteColumnData(worksheet, columnIndex, counter)
        Next
      End If

      _prepareWaitFormUpdater.SetProgress()
    End Sub

    ''' <summary>
    ''' deleteCount only grows after a successful delete. A failed column therefore stays in place
    ''' and does not shift the targets that follow it.
    ''' </summary>
    Private Sub TryDeleteColumnData(worksheet As Worksheet, index As Integer, ByRef deleteCount As Integer)
      Try
        Dim range As Range = worksheet.Cells(1, index - deleteCount)
        Dim entireColumn As Range = range.EntireColumn
        entireColumn.Delete()
        _report.DeletedColumns += 1
        deleteCount += 1
      Catch
        _report.NotDeletedColumns += 1
        _prepareWaitFormUpdater.Fail()
      End Try
    End Sub

    ''' <summary>
    ''' The column is unhidden before its index is recorded. If unhiding throws, the column is
    ''' counted as not deleted and never reaches the delete pass.
    ''' </summary>
    Private Sub TryDeleteColumn(indexesToDelete As List(Of Integer), column As Range)
      Try
        column.Hidden = False
        indexesToDelete.Add(column.Column)
      Catch
        _report.NotDeletedColumns += 1
        _prepareWaitFormUpdater.Fail()
      End Try
    End Sub

    Private Sub TryDeleteRowData(worksheet As Worksheet, index As Integer, ByRef deleteCount As Integer)
      Try
        Dim range As Range = worksheet.Cells(index - deleteCount, 1)
        Dim entireRow As Range = range.EntireRow
        entireRow.Delete()
        _report.DeletedRows += 1
        deleteCount += 1
      Catch
        _report.NotDeletedRows += 1
        _prepareWaitFormUpdater.Fail()
      End Try
    End Sub

    Private Sub TryDeleteRow(row As Range, indexesToDelete As List(Of Integer))
      Try
        row.Hidden = False
        indexesToDelete.Add(row.Row)
      Catch
        _report.NotDeletedRows += 1
        _prepareWaitFormUpdater.Fail()
      End Try
    End Sub

    ''' <summary>
    ''' The sheet is made visible and activated before Delete. Setting worksheet to Nothing on
    ''' success lets the Finally block restore the original visibility only when deletion failed.
    ''' The previously active sheet is reactivated in both cases.
    ''' </summary>
    Private Sub TryRemoveSheet(ByVal worksheet As Worksheet, ByVal visibility As XlSheetVisibility, ByVal activeSh As Worksheet)
      Try
        Try
          worksheet.Visible = XlSheetVisibility.xlSheetVisible
          worksheet.Activate()
          worksheet.Delete()
          worksheet = Nothing
          _report.DeletedSheets += 1
        Catch
          _report.NotDeletedSheets += 1
          _prepareWaitFormUpdater.Fail()
        End Try
      Finally
        If worksheet IsNot Nothing AndAlso worksheet.Visible <> visibility Then
          worksheet.Visible = visibility
        End If
        activeSh.Activate()
      End Try
    End Sub

    Private Class DeleteHiddenRowsColumnsAndSheetsReport
            Implements IPrepareReport

      Public Property DeletedRows As Integer
      Public Property DeletedColumns As Integer
      Public Property DeletedSheets As Integer
      Public Property NotDeletedRows As Integer
      Public Property NotDeletedColumns As Integer
      Public Property NotDeletedSheets As Integer

      ''' <summary>
      ''' The success line is always produced. The failure line is added only when something failed
      ''' or an uncaught exception is signalled, and in that case it is prefixed with the AtLeast
      ''' text. The "s" suffix is used only for counts above 1, so 0 and 1 both read as singular.
      ''' </summary>
      Public Function Report(Optional uncaughtException As Boolean = False) As String Implements IPrepareReport.Report

        Dim s = String.Format(Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteHiddenRowsColumnsAndSheetsSuccess,
          DeletedRows, DeletedColumns, DeletedSheets,
          If(DeletedRows > 1, "s", ""),
          If(DeletedColumns > 1, "s", ""),
          If(DeletedSheets > 1, "s", ""))

        If uncaughtException OrElse NotDeletedRows > 0 OrElse NotDeletedColumns > 0 OrElse NotDeletedSheets > 0 Then
          s += Environment.NewLine
          If uncaughtException Then
            s += Messages.Instance.Excel.Modeling.Clean.CleanReport.AtLeast + " "
          End If
          s += String.Format(Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteHiddenRowsColumnsAndSheetsFailure,
            NotDeletedRows, NotDeletedColumns, NotDeletedSheets,
            If(NotDeletedRows > 1, "s", ""),
            If(NotDeletedColumns > 1, "s", ""),
            If(NotDeletedSheets > 1, "s", ""))
        End If

        Return s
      End Function
    End Class
  End Class
End Namespace
