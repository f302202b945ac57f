Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.BackgroundColor

    ''' <summary>
    ''' Applies one fixed fill. It also acts as the repeat of the cycling command.
    ''' </summary>
    Public Class SpecificBackgroundColorCommand
        Inherits RepeatableRangeOrChartCommand

        Private ReadOnly _backgroundFormatting As IGenericBackgroundFormatting

        Private Shared ReadOnly Property SavedStateBeforeCycling As UndoFormatting
            Get
                Return TableStyle.UndoFormatting.Value
            End Get
        End Property

        Public Sub New(name As String, backgroundFormatting As IGenericBackgroundFormatting)
            MyBase.New(name)
            _backgroundFormatting = backgroundFormatting
        End Sub


        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            ' Clearing it makes the next cycle save the fill set here, not restore an older one.
            SavedStateBeforeCycling.Clear()
            Dim unprotectedRanges = RangesFormatter.GetUnprotectedRanges(range)
            For Each rng In unprotectedRanges
                _backgroundFormatting.Apply(rng)
            Next
            StatsTracker.TrackSingleAction(LorviLinActions.XLSBackgroundColorDropdown)
        End Sub

        ''' <summary>
        ''' Chart labels have no saved state to clear.
        ''' </summary>
        Protected Overrides Sub ChartAction(selection As Object)
            _backgroundFormatting.Apply(selection)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartBackgroundColorDropdown)
        End Sub

    End Class

End Namespace
