' Resets a selected range or chart part to the default font. It uses the font dropdown tracking
' actions shared with SpecificFontCommand.
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking


Namespace Excel.Commands.Font
    Public Class DefaultFontCommand : Inherits RepeatableRangeOrChartCommand
        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            ' This command keeps no state between runs, unlike CyclingFontCommand, which remembers
            ' its last font.
            RangesFormatter.ApplyDefaultFontToRange(range)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSFontDropdown)
        End Sub

        Protected Overrides Sub ChartAction(selection As Object)

            ExcelToolbox.Charts.ChartFormatter.ApplyDefaultFontToChartPart(selection)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartFontDropdown)
        End Sub


    End Class
End Namespace
