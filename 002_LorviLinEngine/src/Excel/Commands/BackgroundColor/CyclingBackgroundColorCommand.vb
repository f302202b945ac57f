Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.BackgroundColor

    ''' <summary>
    ''' Cycles cells or chart labels through a preset fill list; past the last entry, cells get
    ''' their saved fill back or no fill, and charts get no fill.
    ''' </summary>
    Public Class CyclingBackgroundColorCommand
        Inherits RepeatableRangeOrChartCommand

        Private ReadOnly _backgroundFormattings As List(Of RngInterior)

        Private _appliedFormatting As IGenericBackgroundFormatting

        ''' <summary>
        ''' This saved state is shared with SpecificBackgroundColorCommand, which clears it.
        ''' </summary>
        Private Shared ReadOnly Property SavedStateBeforeCycling As UndoFormatting
            Get
                Return TableStyle.UndoFormatting.Value
            End Get
        End Property

        Public Sub New(name As String, backgroundFormattings As List(Of RngInterior))
            MyBase.New(name)
            _backgroundFormattings = backgroundFormattings
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            Dim unprotectedRanges = RangesFormatter.GetUnprotectedRanges(range)
            If Not unprotectedRanges.Any Then Return

            Dim referenceRange = unprotectedRanges.First

            ' The fill is saved only when it is outside the cycle, so a later press never saves
            ' one of the cycle's own colours.
            If Not CurrentStyleIsInCycle(referenceRange) Then
                SavedStateBeforeCycling.StoreFormatting(referenceRange, _backgroundFormattings.First, userConfirmation, False)
            End If

            Dim nextFormatting = GetNextFormattingOrNothing(referenceRange, _backgroundFormattings)
            ' Nothing means the reference range already shows the last fill in the list.
            If nextFormatting Is Nothing Then
                If SavedStateBeforeCycling.CanBeRestored(referenceRange, False) Then
                    SavedStateBeforeCycling.Restore(referenceRange, False)
                    ' Repeating must reapply the restored fill, so it is read back from the cell.
                    _appliedFormatting = New RngInterior(referenceRange)
                    unprotectedRanges.Skip(1).ForEach(Sub(rng) _backgroundFormattings.First.ApplyFormat(rng))
                    UndoManager.Commit()
                    Return
                Else
                    ' With no saved state to restore, the cycle ends in no fill.
                    nextFormatting = New NoFillBackgroundFormatting()
                End If
            End If
            unprotectedRanges.ForEach(Sub(rng) nextFormatting.Apply(rng))
            _appliedFormatting = nextFormatting
            StatsTracker.TrackSingleAction(LorviLinActions.XLSBackgroundColor)
        End Sub

        Private Function CurrentStyleIsInCycle(referenceRange As Microsoft.Office.Interop.Excel.Range) As Boolean
            Return _backgroundFormattings.Any(Function(formatting) formatting.IsAlreadyAppliedTo(referenceRange))
        End Function

        ''' <summary>
        ''' Charts keep no saved state, so their cycle always ends in no fill.
        ''' </summary>
        Protected Overrides Sub ChartAction(selection As Object)
            Dim nextFormatting = GetNextFormattingOrNothing(selection, _backgroundFormattings)
            If nextFormatting IsNot Nothing Then
                nextFormatting.Apply(selection)
                _appliedFormatting = nextFormatting
            Else
                Dim noFill = New NoFillBackgroundFormatting()
                noFill.Apply(selection)
                _appliedFormatting = noFill
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartBackgroundColorButton)
        End Sub

        ''' <summary>
        ''' Returns the entry after the first match, Nothing if the last entry matches, and the
        ''' first entry if none match. With three entries, a match at index 1 gives index 2. An
        ''' empty list throws.
        ''' </summary>
        Private Shared Function GetNextFormattingOrNothing(
                selection As Object,
                availableGenericBackgroundFormattings As List(Of RngInterior)
            ) As IGenericBackgroundFormatting
            For formattingIndex As Integer = 0 To availableGenericBackgroundFormattings.Count - 1
                Dim formatting = availableGenericBackgroundFormattings(formattingIndex)
                If formatting.IsAlreadyAppliedTo(selection) Then
                    Dim nextFormattingIndex = formattingIndex + 1
                    If nextFormattingIndex < availableGenericBackgroundFormattings.Count Then
                        Return availableGenericBackgroundFormattings(nextFormattingIndex)
                    End If
                    Return Nothing
                End If
            Next
            Return availableGenericBackgroundFormattings.First()
        End Function

        ''' <summary>
        ''' Repeat reapplies the last fill instead of moving the cycle on. It returns Nothing until
        ''' something has been applied.
        ''' </summary>
        Public Overrides Function GetCommandToRepeat() As IRepeatableLorviLinCommand
            If _appliedFormatting Is Nothing Then Return Nothing
            Return New SpecificBackgroundColorCommand(Name, _appliedFormatting)
        End Function

    End Class

End Namespace
