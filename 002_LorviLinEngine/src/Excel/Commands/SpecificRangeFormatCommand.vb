' Applies one fixed format item to a range and tracks the given action. A cycling format command
' returns this command as its repeat, carrying the item it last applied.
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands
Public Class SpecificRangeFormatCommand
    Inherits UndoableRepeatableRangeCommand

    Private ReadOnly Property Format As RngFormatItem
    Private ReadOnly Property Action As LorviLinActions

    Sub New(name As String, formatItem As RngFormatItem, action As LorviLinActions)
        MyBase.New(name)
        _Action = action
        _Format = formatItem
    End Sub

    Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
        ' Tracking comes before formatting, so the action is counted even if applying the format
        ' throws.
        StatsTracker.TrackSingleAction(Action)
        RangesFormatter.ApplyFormatingItem(range, Format)
    End Sub

End Class
End Namespace
