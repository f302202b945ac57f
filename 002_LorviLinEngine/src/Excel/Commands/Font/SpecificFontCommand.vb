' Applies one fixed font format, passed in at construction, to a selected range or chart part.
' CyclingFontCommand creates it to repeat its last applied font.
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking


Namespace Excel.Commands.Font
    Public Class SpecificFontCommand : Inherits RepeatableRangeOrChartCommand

        ''' <summary>
        ''' ReadOnly, so repeated runs reuse exactly the format captured when the command was built.
        ''' </summary>
        Private ReadOnly _fontStyle As RngFormatItem

        Public Sub New(name As String, rngFormatItem As RngFormatItem)
            MyBase.New(name)
            _fontStyle = rngFormatItem
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            RangesFormatter.ApplyFontToRange(range, _fontStyle)
            ' Tracked under the same action as DefaultFontCommand, with no extra metadata.
            StatsTracker.TrackSingleAction(LorviLinActions.XLSFontDropdown)
        End Sub


        Protected Overrides Sub ChartAction(selection As Object)

            ExcelToolbox.Charts.ChartFormatter.ApplyFontToChartPart(selection, _fontStyle)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartFontDropdown)

        End Sub

    End Class
End Namespace
