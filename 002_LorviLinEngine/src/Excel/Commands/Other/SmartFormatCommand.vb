Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.Other
''' <summary>
''' Smart format: the selected tables take the active style's smart format (a second run on the
''' same table gives back what it had), the selected chart takes the style's chart format.
''' </summary>
Public Class SmartFormatCommand
    Inherits RepeatableRangeOrChartCommand

    Public Sub New(name As String)
        MyBase.New(name)
        ' Smart format sets row heights, so whole rows are saved for undo.
        EntireRows = True
    End Sub

    Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As ExcelToolbox.Undo.RangeUndo.UserRangeConfirmation)
        RangesFormatter.SmartFormatRanges(range, userConfirmation, EntireRows)
        StatsTracker.TrackSingleAction(LorviLinActions.XLSSmartFormatRange)
    End Sub

    Protected Overrides Sub ChartAction(selection As Object)
        ChartFormatter.SmartFormatChartIfTypeSupported(Engine.Excel.Application.ActiveChart)
        StatsTracker.TrackSingleAction(LorviLinActions.XLSSmartFormatChart)
    End Sub

End Class
End Namespace
