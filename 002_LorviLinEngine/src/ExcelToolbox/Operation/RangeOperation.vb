' Applies one of three fixed operations to every cell of one address on each selected worksheet,
' and hands the per-cell work to a CellOperation built with the formula flag.
' PerformOperationOnEntireSelection keeps only unprotected worksheets and may ask the user to
' confirm a large job. It then records a usage statistic and walks each sheet's address clipped to
' that sheet's used range. The operation type set in the constructor drives both the statistic and
' the per-cell dispatch, and an undefined type throws.
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel

Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.UserDialog
Imports LorviLin.Stats.Tracking

Namespace ExcelToolbox.Operation

    Public NotInheritable Class RangeOperation
        Private ReadOnly _type As OperationType
        Private ReadOnly _askUserConfirmation As Boolean
        Private ReadOnly _cellOperation As CellOperation

        Public Sub New(type As OperationType, applyToFormulas As Boolean, askUserConfirmation As Boolean)
            _type = type
            _askUserConfirmation = askUserConfirmation
            _cellOperation = New CellOperation(applyToFormulas)
        End Sub

        Friend Sub PerformOperationOnEntireSelection(selectedSheets As Sheets, addressLocal As String)
            If selectedSheets.Count < 1 Then
                Exit Sub
            End If

            'Get worksheets from selection and check range size
            Dim listSheets As List(Of Worksheet) = GetValidSheets(selectedSheets)
            ' A cancelled confirmation leaves every sheet untouched and records no statistic.
            If RangeTooBigAndUserCancels(listSheets, addressLocal) Then
                Exit Sub
            End If

            ' Tracking runs before any cell is changed, so an undefined operation type throws
            ' while the workbook is still unmodified.
            TrackOperation()

            For Each sheet As Worksheet In listSheets
                Dim range As Range = TryGetRange(addressLocal, sheet)
                ' Intersect yields Nothing when the address lies wholly outside the sheet's used
                ' range, so such sheets are skipped.
                If range Is Nothing Then
                    Continue For
                End If

                For Each cell As Range In range
                    PerformOperationOnCell(cell)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Clipping to the used range stops a whole-column or whole-sheet address from visiting the
        ''' empty cells beyond the data.
        ''' </summary>
        Private Shared Function TryGetRange(addressLocal As String, sheet As Worksheet) As Range
            'Get local range from current cell
            Dim range As Range = sheet.Range(addressLocal)
            'Get used range from worksheet and intersect it with the local selection
            Dim usedRange As Range = sheet.UsedRange
            range = range.Application.Intersect(range, usedRange)
            Return range
        End Function

        Private Sub TrackOperation()
            Select Case _type
                Case OperationType.ChangeSign
                    StatsTracker.TrackSingleAction(LorviLinActions.XLSOperationChangeSign)
                Case OperationType.Division
                    StatsTracker.TrackSingleAction(LorviLinActions.XLSOperationDivision)
                Case OperationType.Multiplication
                    StatsTracker.TrackSingleAction(LorviLinActions.XLSOperationMultiplication)
                Case Else
                    Throw New InvalidEnumArgumentException("OperationType")
            End Select
        End Sub

        Private Sub PerformOperationOnCell(cell As Range)
            Select Case _type
                Case OperationType.Multiplication
                    _cellOperation.Multiply(cell)
                Case OperationType.Division
                    _cellOperation.Divide(cell)
                Case OperationType.ChangeSign
                    _cellOperation.ChangeSign(cell)
                Case Else
                    Throw New InvalidEnumArgumentException("OperationType")
            End Select
        End Sub

        ''' <summary>
        ''' Counts the cells of the raw address on every sheet, not clipped to the used range, and
        ''' compares the total with 50000. Example: A1:Z2000 is 52000 cells per sheet, so three
        ''' sheets give 156000 and the OK/Cancel warning appears. Only Cancel returns True. With
        ''' confirmation off, it never asks.
        ''' </summary>
        Private Function RangeTooBigAndUserCancels(listSheets As List(Of Worksheet), addressLocal As String) As Boolean
            If Not _askUserConfirmation Then
                Return False
            End If

            Dim largerange As Long
            For Each sheet As Worksheet In listSheets
                Dim range As Range = sheet.Range(addressLocal)
                ' CountLarge and a Long total hold cell counts beyond the Integer range, such as a
                ' whole sheet.
                largerange += CLng(range.CountLarge)
            Next

            If largerange > 50000 Then
                Dim Reponse As MsgBoxResult =
                    ShowMsgBox(
                        String.Format(Messages.Instance.Excel.LargeRangeWarning, 50000),
                        MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation +
                        MsgBoxStyle.MsgBoxSetForeground,
                        Messages.Instance.Common.TitleWarning)
                Return Reponse = MsgBoxResult.Cancel
            End If

            Return False
        End Function

        ''' <summary>
        ''' Chart sheets and other non-worksheet items fail the cast and are dropped, as are
        ''' worksheets whose contents are protected; an empty list means no sheet is processed.
        ''' </summary>
        Private Shared Function GetValidSheets(selectedSheets As Sheets) As List(Of Worksheet)
            Dim listSheets As New List(Of Worksheet)
            For Each item As Object In selectedSheets
                Dim sheet As Worksheet = TryCast(item, Worksheet)
                If sheet Is Nothing OrElse sheet.ProtectContents Then
                    Continue For
                End If

                listSheets.Add(sheet)
            Next
            Return listSheets
        End Function

    End Class

End Namespace
