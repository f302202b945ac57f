' Applies one fixed border line style, given at construction, to a selected range or chart part.
' CyclingBordersCommand builds it to repeat its last applied style.
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking


Namespace Excel.Commands.Borders
    Public Class SpecificBordersCommand : Inherits RepeatableRangeOrChartCommand

        ''' <summary>
        ''' ReadOnly, so every run of this instance applies the same style.
        ''' </summary>
        Private ReadOnly _borderFormat As LineStyle

        Public Sub New(name As String, borderFormat As LineStyle)
            MyBase.New(name)
            _borderFormat = borderFormat
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            RangesFormatter.ApplyBorders(range, _borderFormat)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSCustomBordersDropdown)
        End Sub


        Protected Overrides Sub ChartAction(selection As Object)

            ' The chart path uses the same stored style, so a repeat works whichever kind of
            ' selection is active.
            ExcelToolbox.Charts.ChartFormatter.ApplyBordersToChartPart(selection, _borderFormat)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartCustomBordersDropdown)

        End Sub


    End Class

End Namespace
