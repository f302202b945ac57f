' Toggles and cycles Excel formatting across the current selection, with the table style, line
' styles and format items coming from the style library. Every entry point first narrows the
' selection to unprotected ranges through GetUnprotectedRanges; when several sheets are selected,
' this yields the same address on each selected worksheet. The first range is the reference: its
' current format decides what to apply next, and it alone is snapshotted or restored through the
' shared TableStyle.UndoFormatting object. The other ranges just receive the chosen format.
' One-shot methods clear that shared undo state, and the cycling methods clear it only when the
' stored format is not the one they cycle from.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Formatting

    Public Class RangesFormatter

#Region "Smart format detection"

        ''' <summary>
        ''' Toggles the smart table format on the first range: if the style is already present it
        ''' tries to restore the saved snapshot, otherwise it snapshots and then formats. Each
        ''' remaining range (from other selected sheets) is passed to SmartFormatTable after either
        ''' branch, so those ranges are formatted even when the first one was restored.
        ''' </summary>
        Friend Shared Sub SmartFormatRanges(selection As MsExcel.Range, Optional userConfirmation As RangeUndo.UserRangeConfirmation = RangeUndo.UserRangeConfirmation.None, Optional entireRows As Boolean = True)
            Log.Info("Smart format table: start")
            Dim activeStyle = StyleLibrary.GetInstance(True).ActiveStyle
            ' Smart formatting stores its snapshot with a Nothing format, so a non-Nothing stored
            ' format means the last snapshot came from a cycling method and cannot serve this
            ' toggle.
            If TableStyle.UndoFormatting.Value.FormatAppliedDuringLastSave IsNot Nothing Then
                Log.Info("Smart format table: last lorvilin formatting action was not a smart format, clear stack...")
                TableStyle.UndoFormatting.Value.Clear()
            End If
            '将选中的区域放到list中
            Dim rangeList = GetUnprotectedRanges(selection)
            Log.Info("Smart format table: number of ranges to format: " & rangeList.Count)
            If rangeList.Count > 0 Then

                Dim firstRng = rangeList(0)
                ' Only the first contiguous area of a multi-area range is detected, formatted or
                ' restored; other areas are left untouched.
                If firstRng.Areas.Count > 0 Then firstRng = firstRng.Areas.Item(1)

                ' Detection and formatting use the same row and column slices, so a range
                ' formatted by SmartFormatTable is detected as formatted on the next call, and the
                ' toggle undoes it.
                If IsSmartFormatDetected(firstRng, activeStyle) Then
                    Log.Info("Smart format table: smart format detected on range, try un-applying it")
                    If TableStyle.UndoFormatting.Value.CanBeRestored(firstRng, entireRows) Then
                        Log.Info("Smart format table: smart format detected on range, un-applying it")
                        TableStyle.UndoFormatting.Value.Restore(firstRng, entireRows)
                    End If
                Else
                    Log.Info("Smart format table: smart format not detected on range, apply it")
                    ' If the snapshot is refused (for example, the user declines the range-size
                    ' confirmation), nothing is formatted on any range.
                    If Not TableStyle.UndoFormatting.Value.StoreFormatting(firstRng, Nothing, userConfirmation, entireRows) Then Return
                    SmartFormatTable(firstRng, activeStyle)
                End If

                For i = 1 To rangeList.Count - 1
                    Dim nextRng = rangeList(i)
                    If nextRng.Areas.Count > 0 Then nextRng = nextRng.Areas.Item(1)
                    SmartFormatTable(nextRng, activeStyle)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Returns True only when every action of every applicable category is already on its slice
        ''' of the range. The flag starts True and is AND-ed with each check, so a style with no
        ''' actions counts as detected, and AndAlso skips further checks once one fails.
        ''' </summary>
        Private Shared Function IsSmartFormatDetected(continuousRange As MsExcel.Range, style As TableStyle) As Boolean
            Dim rngIsAlreadySmartFormatted = True
            For Each smartFormatCategory As TableStyle.SmartFormatItems In style.SmartFormatActions.Keys
                Select Case smartFormatCategory

                    Case TableStyle.SmartFormatItems.FirstColumn
                        For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                            rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Columns.Item(1))
                        Next
                    Case TableStyle.SmartFormatItems.FirstLine
                        For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                            rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Rows.Item(1))
                        Next
                    Case TableStyle.SmartFormatItems.OtherColumns
                        ' Other columns are every column but the first: the range is shrunk by one
                        ' column and shifted right by one, so a 5-column range checks columns 2 to
                        ' 5.
                        If continuousRange.Columns.Count > 1 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Resize(continuousRange.Rows.Count, continuousRange.Columns.Count - 1).Offset(0, 1))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.SecondLine
                        If continuousRange.Rows.Count >= 2 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Rows.Item(2))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.ThirdLine
                        If continuousRange.Rows.Count >= 3 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Rows.Item(3))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.OtherLines
                        ' The middle band runs from row 4 to the row before the last. For 7 rows,
                        ' Resize(3, cols).Offset(3, 0) covers rows 4 to 6, and row 7 is the last
                        ' line. With 4 rows or fewer this band would be empty, so it is skipped.
                        If continuousRange.Rows.Count > 4 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Resize(continuousRange.Rows.Count - 4, continuousRange.Columns.Count).Offset(3, 0))
                            Next
                        End If
                    ' The last-line rule needs at least 4 rows, so in a 3-row table the third row
                    ' is never also treated as the last line.
                    Case TableStyle.SmartFormatItems.lastLine
                        If continuousRange.Rows.Count >= 4 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngIsAlreadySmartFormatted = rngIsAlreadySmartFormatted AndAlso rngItem.IsAlreadyAppliedToRange(continuousRange.Rows.Item(continuousRange.Rows.Count))
                            Next
                        End If
                End Select
            Next
            Return rngIsAlreadySmartFormatted
        End Function

        ''' <summary>
        ''' Applies each action to the same slice that IsSmartFormatDetected checks, with the same
        ''' row and column thresholds; the two methods must change together to keep the toggle
        ''' consistent.
        ''' </summary>
        Private Shared Sub SmartFormatTable(continuousRange As MsExcel.Range, style As TableStyle)

            For Each smartFormatCategory As TableStyle.SmartFormatItems In style.SmartFormatActions.Keys
                Select Case smartFormatCategory

                    Case TableStyle.SmartFormatItems.FirstColumn
                        For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                            rngItem.ApplyFormat(continuousRange.Columns.Item(1))
                        Next
                    Case TableStyle.SmartFormatItems.FirstLine
                        For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                            rngItem.ApplyFormat(continuousRange.Rows.Item(1))
                        Next
                    Case TableStyle.SmartFormatItems.OtherColumns
                        If continuousRange.Columns.Count > 1 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngItem.ApplyFormat(continuousRange.Resize(continuousRange.Rows.Count, continuousRange.Columns.Count - 1).Offset(0, 1))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.SecondLine
                        If continuousRange.Rows.Count >= 2 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngItem.ApplyFormat(continuousRange.Rows.Item(2))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.ThirdLine
                        If continuousRange.Rows.Count >= 3 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngItem.ApplyFormat(continuousRange.Rows.Item(3))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.OtherLines
                        If continuousRange.Rows.Count > 4 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngItem.ApplyFormat(continuousRange.Resize(continuousRange.Rows.Count - 4, continuousRange.Columns.Count).Offset(3, 0))
                            Next
                        End If
                    Case TableStyle.SmartFormatItems.lastLine
                        If continuousRange.Rows.Count >= 4 Then
                            For Each rngItem In style.SmartFormatActions(smartFormatCategory)
                                rngItem.ApplyFormat(continuousRange.Rows.Item(continuousRange.Rows.Count))
                            Next
                        End If
                End Select
            Next
        End Sub

#End Region

        Friend Shared Sub ApplyBorders(range As MsExcel.Range, borderFormatList As LineStyle)
            ' Direct formatting is not recorded for undo, so the stored snapshot is dropped;
            ' otherwise a later cycling call could restore formatting saved before this change.
            TableStyle.UndoFormatting.Value.Clear()
            Dim borderList As List(Of RngBorderItem) = borderFormatList.Borders

            Dim rngList = GetUnprotectedRanges(range)
            For Each range In rngList
                For Each border As RngBorderItem In borderList
                    border.ApplyFormat(range)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Removes every border on each unprotected range and, like the other one-shot methods,
        ''' discards the stored undo snapshot first.
        ''' </summary>
        Friend Shared Sub ApplyNoBorder(range As MsExcel.Range)
            TableStyle.UndoFormatting.Value.Clear()
            Dim rngList = GetUnprotectedRanges(range)
            For Each rng In rngList
                rng.Borders.ClearAll()
            Next
        End Sub

        Friend Shared Sub ApplyLineStyle(style As LineStyle, range As MsExcel.Range)
            TableStyle.UndoFormatting.Value.Clear()
            Dim rngList = GetUnprotectedRanges(range)
            For Each rng In rngList
                style.ApplyFormat(rng)
            Next
        End Sub

        ''' <summary>
        ''' Advances the first range to the next line style in the list and applies the same
        ''' transition to the other ranges. It returns the style applied, or Nothing when a snapshot
        ''' was restored or storing was refused. Ratings come from the first range only.
        ''' </summary>
        Public Shared Function ApplyLineStyleFromList(range As MsExcel.Range, lineStyles As IEnumerable(Of LineStyle), userRangeConfirmation As RangeUndo.UserRangeConfirmation, Optional entireRows As Boolean = False) As LineStyle
            ' The snapshot survives only when it was stored for this list's first style, which is
            ' the one stored on entry into the cycle.
            If Not TableStyle.UndoFormatting.Value.FormatAppliedDuringLastSave Is lineStyles(0) Then
                TableStyle.UndoFormatting.Value.Clear()
            End If
            Dim rngList = GetUnprotectedRanges(range)

            If rngList.Count > 0 Then
                Dim firstRng = rngList(0)
                ' Ratings keep list order, so IndexOf returns the first style that shares the top
                ' rating. For ratings [0, 3, 1] the best index is 1, so style 1 is removed and
                ' style 2 is applied.
                Dim ratingList = lineStyles.Select(Function(style) style.CalculateFormatMatchRating(firstRng)).ToList
                Dim bestMatchRating = ratingList.Max
                LogMatchResult(bestMatchRating, ratingList)
                Dim bestMatchIndex = ratingList.IndexOf(bestMatchRating)
                Dim lastIndex = ratingList.Count - 1
                Dim appliedFormat As LineStyle
                Dim unAppliedFormat As LineStyle = Nothing

                ' With no match, control falls through to the store-and-apply-first step below,
                ' and nothing is removed.
                If bestMatchRating = 0 Then 'There was no match found, so apply the first lineStyle
                ElseIf bestMatchIndex <> lastIndex Then 'Apply the next lineStyle in the list
                        unAppliedFormat = lineStyles.ElementAtOrDefault(bestMatchIndex)
                        appliedFormat = lineStyles.ElementAtOrDefault(bestMatchIndex + 1)

                    Return ApplyToAllRanges(rngList, unAppliedFormat, appliedFormat)
                ElseIf bestMatchIndex = lastIndex Then  'Reach end of list. Apply first format (or remove lines if user confirms)
                        unAppliedFormat = lineStyles.ElementAtOrDefault(lastIndex)
                        appliedFormat = lineStyles.ElementAtOrDefault(0)

                        If TableStyle.UndoFormatting.Value.CanBeRestored(firstRng, entireRows) Then
                            TableStyle.UndoFormatting.Value.Restore(firstRng, entireRows)

                            ' The restore only covers the first range, so the other ranges get an
                            ' explicit swap of the last style for the first.
                            For i = 1 To rngList.Count - 1
                                If unAppliedFormat IsNot Nothing Then unAppliedFormat.UnApplyFormat(rngList.Item(i))
                                appliedFormat.ApplyFormat(rngList.Item(i))
                            Next
                            Return Nothing : End If

                        ' Without a usable snapshot, the wrap simply swaps the last style for the
                        ' first on every range.
                        Return ApplyToAllRanges(rngList, unAppliedFormat, appliedFormat)
                    End If

                If TableStyle.UndoFormatting.Value.StoreFormatting(firstRng, lineStyles.ElementAtOrDefault(0), userRangeConfirmation, entireRows) Then
                    appliedFormat = lineStyles.ElementAtOrDefault(0)
                    Return ApplyToAllRanges(rngList, unAppliedFormat, appliedFormat)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The old style is removed before the new one is applied on each range, so border lines of
        ''' the previous style do not remain under the new one. unAppliedStyle may be Nothing when
        ''' nothing was matched.
        ''' </summary>
        Private Shared Function ApplyToAllRanges(rngList As List(Of MsExcel.Range), unAppliedStyle As LineStyle, appliedStyle As LineStyle) As LineStyle
            For i = 0 To rngList.Count - 1
                If unAppliedStyle IsNot Nothing Then unAppliedStyle.UnApplyFormat(rngList(i))
                appliedStyle.ApplyFormat(rngList(i))
            Next
            Return appliedStyle
        End Function

        ''' <summary>
        ''' Only logs how clear-cut the match was; it does not change the choice. A tie is resolved
        ''' by taking the lowest index.
        ''' </summary>
        Private Shared Sub LogMatchResult(bestRating As Integer, ratings As List(Of Integer))
            If bestRating = 0 Then
                Log.Info("There was no match. Applying first lineStyle")
            ElseIf ratings.Where(Function(r) r = bestRating).Count > 1 Then
                Log.Warning("There are two or more lineStyles that match the format of the current selection, so we'll pick the first that matches")
            ElseIf ratings.Where(Function(r) r > 0).Count > 1 Then
                Log.Info("There are two or more lineStyles that were potential matches, but we could determine a best match")
            ElseIf ratings.Where(Function(r) r > 0).Count = 1 Then
                Log.Info("One lineStyle is matching")
            Else
                ' Reached only when the best rating is non-zero but no rating is positive, which
                ' requires negative ratings.
                Throw New InvalidOperationException("This shouln't happen")
            End If
        End Sub

        ''' <summary>
        ''' Formats the given range as it stands: it does not filter protected sheets and leaves the
        ''' undo snapshot in place.
        ''' </summary>
        Friend Shared Sub ApplyDefaultFontToRange(range As MsExcel.Range)
            Dim defaultFonrmat = RngFont.GetDefaultFont
            defaultFonrmat.ApplyFormat(range)
        End Sub

        Friend Shared Sub ApplyFontToRange(range As MsExcel.Range, fontStyle As RngFormatItem)
            TableStyle.UndoFormatting.Value.Clear()
            Dim rngList = GetUnprotectedRanges(range)

            For Each range In rngList
                fontStyle.ApplyFormat(range)
            Next
        End Sub

        Public Shared Function GetUserRangeConfirmation(userConfirmedRangeSize As Boolean) As RangeUndo.UserRangeConfirmation
            Return If(userConfirmedRangeSize, RangeUndo.UserRangeConfirmation.None, RangeUndo.UserRangeConfirmation.UserConfirmedFormatLossWarning)
        End Function

        ''' <summary>
        ''' Maps the selection's address onto each selected worksheet and keeps only those whose
        ''' contents are not protected. Chart sheets in a group selection are skipped. If no range
        ''' is left, it throws the protected-sheet message, so callers never receive an empty list.
        ''' </summary>
        Public Shared Function GetUnprotectedRanges(rng As MsExcel.Range) As List(Of MsExcel.Range)
            Dim app As MsExcel.Application = Engine.Excel.Application
            Dim wksht As MsExcel.Worksheet

            Dim rngList As New List(Of MsExcel.Range)
            ' For a single sheet, the original range object is returned instead of one rebuilt
            ' from its address.
            If app.ActiveWindow.GetSelectedSheetsCount > 1 Then
                For Each sheet In app.ActiveWindow.SelectedSheets
                    If TypeOf sheet Is MsExcel.Worksheet Then
                        wksht = CType(sheet, MsExcel.Worksheet)
                        If Not wksht.ProtectContents Then
                            ' AddressLocal rebuilds the same cells on each grouped sheet. When the
                            ' active sheet is added, it is the last element, so reversing the list
                            ' moves it to index 0; sheets added later are appended after it.
                            rngList.Add(wksht.Range(rng.AddressLocal))
                            ' Reverse the position of active worksheet so that it is first in the list.
                            If wksht Is app.ActiveSheet Then rngList.Reverse()
                        End If
                    End If
                Next

            Else
                If Not rng.Worksheet.ProtectContents Then
                    rngList.Add(rng)
                End If
            End If
            If Not rngList.Any Then Throw New ImpossibleActionMessageException(Messages.Instance.Excel.WsProtected)
            Return rngList
        End Function

        ''' <summary>
        ''' Same pattern as the other one-shot methods: it discards the undo snapshot, then formats
        ''' each unprotected range.
        ''' </summary>
        Public Shared Sub ApplyFormatingItem(range As MsExcel.Range, formatItem As RngFormatItem)
            TableStyle.UndoFormatting.Value.Clear()
            Dim rngList = GetUnprotectedRanges(range)
            For Each rng In rngList
                formatItem.ApplyFormat(rng)
            Next
        End Sub

        ''' <summary>
        ''' Cycles through the list using the first range's format. If item i is present, item i+1
        ''' is applied everywhere. If the last item is present, the snapshot is restored, or the
        ''' cycle wraps to the first item. If nothing matches, a snapshot is taken and the first
        ''' item is applied. For [A, B, C]: A goes to B, B goes to C, C goes back to the restored
        ''' format or to A.
        ''' </summary>
        Public Shared Function ApplyFormattingItemFromList(range As MsExcel.Range, rangeFormattingList As List(Of RngFormatItem), userRangeConfirmation As RangeUndo.UserRangeConfirmation, Optional entireRows As Boolean = False) As RngFormatItem
            ' As in the line-style cycle, the snapshot is kept only when it was stored for this
            ' list's first item.
            If Not TableStyle.UndoFormatting.Value.FormatAppliedDuringLastSave Is rangeFormattingList(0) Then
                TableStyle.UndoFormatting.Value.Clear()
            End If

            Dim rngList = GetUnprotectedRanges(range)

            If Not rngList.Any Then Return Nothing
            Dim firstRng = rngList.First
            Dim rngToDetectFormat = GetRangeToDetectFormatFrom(firstRng)
            ' The loop stops one short of the last item because the last item has no successor; it
            ' is handled separately below. The first matching item wins when several match.
            For i = 0 To rangeFormattingList.Count - 2
                If rangeFormattingList(i).IsAlreadyAppliedToRange(rngToDetectFormat) Then
                    Dim newFormatItem = rangeFormattingList(i + 1)
                    rngList.ForEach(Sub(rng) newFormatItem.ApplyFormat(rng))
                    Return newFormatItem
                End If
            Next

            If rangeFormattingList.Last.IsAlreadyAppliedToRange(rngToDetectFormat) Then
                If TableStyle.UndoFormatting.Value.CanBeRestored(firstRng, entireRows) Then
                    TableStyle.UndoFormatting.Value.Restore(firstRng, entireRows)
                    ' The first range is restored; Skip(1) leaves it out so the restored format is
                    ' not overwritten, and only the other ranges get the first item.
                    rngList.Skip(1).ForEach(Sub(rng) rangeFormattingList.First.ApplyFormat(rng))
                    Return Nothing
                End If
            End If

            ' Reached when nothing matched, or when the last item matched but no snapshot could be
            ' restored. In the second case the cycle restarts with a fresh snapshot.
            Dim storingSuccess = TableStyle.UndoFormatting.Value.StoreFormatting(firstRng, rangeFormattingList.First, userRangeConfirmation, entireRows)

            If Not storingSuccess Then Return Nothing

            Dim newRngFormatting = rangeFormattingList.First
            rngList.ForEach(Sub(rng) newRngFormatting.ApplyFormat(rng))
            Return newRngFormatting
        End Function

        ''' <summary>
        ''' Limits detection to visible cells so that hidden rows or columns do not affect the
        ''' result. Single cells are passed through because Excel's SpecialCells on one cell
        ''' searches the whole sheet.
        ''' </summary>
        Private Shared Function GetRangeToDetectFormatFrom(targetRange As MsExcel.Range) As MsExcel.Range
            Try
                'We won't try to restore hidden cells. Otherwise the range formatting may stay merged
                If targetRange.CountLarge <> 1 Then Return targetRange.SpecialCells(MsExcel.XlCellType.xlCellTypeVisible)
            Catch
            End Try
            ' If there are no visible cells, SpecialCells throws; the exception is swallowed and
            ' the whole range is used instead.
            Return targetRange
        End Function

    End Class

End Namespace
