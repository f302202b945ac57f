' Applies one fixed line style to a range and records the given action first. A cycling line-style
' command returns this command as its repeat, so the last chosen style is reapplied.
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands
Public Class SpecificRangeLineStyleCommand
    Inherits UndoableRepeatableRangeCommand

    Private Property LineStyle As LineStyle
    Private ReadOnly Property Action As LorviLinActions

    Sub New(name As String, lineStyle As LineStyle, action As LorviLinActions)
        MyBase.New(name)
        _Action = action
        Me.LineStyle = lineStyle
    End Sub

    Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmedRangeSize As RangeUndo.UserRangeConfirmation)
        StatsTracker.TrackSingleAction(Action)
        ' The style comes first and the range second, the reverse of the order ApplyFormatingItem
        ' takes.
        RangesFormatter.ApplyLineStyle(LineStyle, range)
    End Sub
End Class
End Namespace
