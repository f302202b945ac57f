' Fills the current Excel selection through an IFillDirection, which supplies all the
' direction-specific geometry. A selection that is one cell long along the fill direction is first
' extended. Its new length is copied from the nearest neighbouring filled line on either side,
' skipping lines with only one filled cell. The resulting range then goes into an undo entry. The
' entry is registered and the fill runs only if the user confirms the range size.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Clean.SpreadsheetDocumentClean
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Engine.ExcelToolbox.Undo.UndoEntries
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.FastFill
    Public Class FastFiller
        Private ReadOnly _application As Application
        Private ReadOnly _filler As IFillDirection

        Private _selectedRange As Range

        Sub New(application As Application, filler As IFillDirection)
            _application = application
            _filler = filler
            ' A selection that is not a Range, such as a chart, becomes Nothing here, and Execute
            ' then does nothing.
            _selectedRange = TryCast(_application.Selection, Range)
        End Sub

        Sub Execute(actionName As String)
            If _selectedRange Is Nothing Then Return

            If IsRangeOneDimensional(_selectedRange) Then
                ' Resizing happens before the undo entry is built, so the entry covers every cell
                ' the fill will write.
                _selectedRange = ResizeRangeForFilling()
            End If

            ' If the user declines, the sheet stays untouched and no undo entry is registered.
            If RegisterUndoEntryIfUserAgrees(actionName) Then
                _filler.FillSelectedRange(_selectedRange)
            End If
        End Sub

        Private Function IsRangeOneDimensional(selectedRange As Range) As Boolean
            Return _filler.GetLongitudinalRange(selectedRange).Count = 1
        End Function

        Private Function RegisterUndoEntryIfUserAgrees(actionName As String) As Boolean
            Dim undoEntry As New RangeUndoEntry(
                actionName,
                _application.ActiveWorkbook,
                _selectedRange,
                True,
                False,
                False)

            If undoEntry.UserContinueRangeSizeConfirmation = False Then
                Return False
            Else
                UndoManager.Register(undoEntry)
                Return True
            End If
        End Function


        Private Function ResizeRangeForFilling() As Range
            Dim lengthToFill = GetLengthToFill()
            Return _filler.ResizeRangeForFilling(_selectedRange, lengthToFill)
        End Function

        Private Function GetLengthToFill() As Integer
            Dim firstTransversalElement = _filler.GetFirstTransversalRange(_selectedRange)
            Dim closestRangeBefore = GetClosestRangeWithMultipleCells(firstTransversalElement, _filler.PrecedingRangeDirection)
            Dim lastTransversalElement = _filler.GetLastTransversalRange(_selectedRange)
            Dim closestRangeAfter = GetClosestRangeWithMultipleCells(lastTransversalElement, _filler.NextRangeDirection)

            ' A neighbour that is missing, or whose value is empty, counts as absent. With none on
            ' either side, the length stays 1 and the selection is not extended.
            If closestRangeBefore?.Value() Is Nothing AndAlso closestRangeAfter?.Value() Is Nothing Then
                Log.Info("Both columns are unbounded. Did nothing.")
                Return 1
            ElseIf closestRangeBefore?.Value() IsNot Nothing AndAlso closestRangeAfter?.Value() IsNot Nothing Then
                Return GetClosestOrWeakerColumnLength(_selectedRange, lastTransversalElement, closestRangeBefore, closestRangeAfter)
            ElseIf closestRangeBefore?.Value() IsNot Nothing Then
                Return GetCountOfNonEmptyCellsBelowOrRight(closestRangeBefore)
            Else
                Return GetCountOfNonEmptyCellsBelowOrRight(closestRangeAfter)
            End If
        End Function


        Private Function GetClosestRangeWithMultipleCells(selectedRange As Range, direction As XlDirection) As Range
            Dim closestRange = GetClosestRange(selectedRange, direction)
            ' A neighbour with a single filled cell in the fill direction is skipped, and the
            ' search continues from it. The recursion ends when no further range is found or a
            ' longer run turns up.
            If closestRange Is Nothing OrElse GetCountOfNonEmptyCellsBelowOrRight(closestRange) <> 1 Then
                Return closestRange
            Else
                Return GetClosestRangeWithMultipleCells(closestRange, direction)
            End If
        End Function

        Private Function GetClosestRange(referencedRange As Range, direction As XlDirection) As Range
            ' An immediately adjacent non-empty cell wins. Otherwise Range.End jumps to the next
            ' filled block, as Ctrl+arrow does.
            Dim adjacentCell = _filler.GetAdjacentCellIfNotEmpty(referencedRange, direction)
            If adjacentCell IsNot Nothing Then
                Return adjacentCell
            End If
            Return GetPrecedingOrNextRange(referencedRange, direction)
        End Function


        Private Function GetPrecedingOrNextRange(referencedRange As Range, direction As XlDirection) As Range
            Dim cell As Range = referencedRange.End(direction)
            ' If the jump ends at transversal distance 0 from the start, no other line was
            ' reached, so Nothing is returned.
            Dim isCoplanar As Boolean = _filler.GetTransversalDistance(cell, referencedRange) = 0
            If isCoplanar Then
                Return Nothing
            Else
                Return cell
            End If
        End Function

        Private Function GetClosestOrWeakerColumnLength(selectedRange As Range, lastTransversalElement As Range,
                                                        closestRangeBefore As Range, closestRangeAfter As Range) As Integer
            Dim distanceBefore = _filler.GetTransversalDistance(selectedRange, closestRangeBefore)
            Dim distanceAfter = _filler.GetTransversalDistance(closestRangeAfter, lastTransversalElement)
            Dim lengthBefore = GetCountOfNonEmptyCellsBelowOrRight(closestRangeBefore)
            Dim lengthAfter = GetCountOfNonEmptyCellsBelowOrRight(closestRangeAfter)
            ' The closer neighbour supplies the length, and on a tie the shorter one does.
            ' Example: before at distance 2 with 10 cells and after at distance 2 with 4 cells
            ' gives 4. If after were at distance 1, its 4 would win on distance alone.
            If distanceBefore = distanceAfter Then
                Return If(lengthBefore < lengthAfter, lengthBefore, lengthAfter)
            Else
                Return If(distanceBefore < distanceAfter, lengthBefore, lengthAfter)
            End If
        End Function

        Private Function GetCountOfNonEmptyCellsBelowOrRight(cell As Range) As Integer
            ' A lone value counts as 1 without calling End, which would otherwise jump to some
            ' distant block.
            If IsAdjacentCellEmpty(cell) Then
                Return 1
            End If

            ' The range spans from the cell to the end of its contiguous run. For values in rows 3
            ' to 7, starting at row 3 gives a count of 5.
            Dim rangeToEnd = cell.Worksheet(cell, cell.End(_filler.FillDirection))

            Return rangeToEnd.TryCount()
        End Function

        Private Function IsAdjacentCellEmpty(cell As Range) As Boolean
            Try
                Return _filler.GetOffsettedRange(cell, 1).Value() Is Nothing
            Catch ex As COMException
                Return True
            End Try
        End Function
    End Class
End Namespace
