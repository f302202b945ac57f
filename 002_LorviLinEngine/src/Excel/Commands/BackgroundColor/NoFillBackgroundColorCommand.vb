' Clears the background fill of either a cell range or a chart selection through one shared
' NoFillBackgroundFormatting instance. Each of the two paths records its own usage statistic, so
' range and chart uses are counted apart.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.BackgroundColor
Public Class NoFillBackgroundColorCommand
    Inherits RepeatableRangeOrChartCommand

    Private ReadOnly _noFillBackgroundFormatting As New NoFillBackgroundFormatting()

    Sub New(name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' The statistic is recorded after Apply, so if clearing the fill throws, nothing is tracked.
    ''' </summary>
    Protected Overrides Sub RangeAction(range As Range, userConfirmation As RangeUndo.UserRangeConfirmation)
        _noFillBackgroundFormatting.Apply(range)
        StatsTracker.TrackSingleAction(LorviLinActions.BackgroundColorNoFill)
    End Sub

    Protected Overrides Sub ChartAction(selection As Object)
        _noFillBackgroundFormatting.Apply(selection)
        StatsTracker.TrackSingleAction(LorviLinActions.ChartNoFillBackground)
    End Sub

End Class
End Namespace
