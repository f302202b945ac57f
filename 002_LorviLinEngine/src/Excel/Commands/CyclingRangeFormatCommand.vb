' Formats a range with an item that the list-based formatter picks from Formats, and keeps the
' item it returned. Repeating then hands back a command that reapplies exactly that item instead
' of cycling through the list again.
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands
Public Class CyclingRangeFormatCommand
    Inherits UndoableRepeatableRangeCommand

    Private ReadOnly Property Formats As List(Of RngFormatItem)
    Private ReadOnly Property Action As LorviLinActions
    Private ReadOnly Property RepeatedAction As LorviLinActions
    ''' <summary>
    ''' Stays Nothing until RangeAction runs, then holds the item last returned by
    ''' ApplyFormattingItemFromList.
    ''' </summary>
    Private Property LastApplied As RngFormatItem

    Sub New(name As String, formats As List(Of RngFormatItem), action As LorviLinActions, repeatedAction As LorviLinActions)
        MyBase.New(name)
        _Formats = formats
        _Action = action
        _RepeatedAction = repeatedAction
    End Sub

    Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
        StatsTracker.TrackSingleAction(Action)
        LastApplied = RangesFormatter.ApplyFormattingItemFromList(range, Formats, userConfirmation, EntireRows)
    End Sub

    Public Overrides Function GetCommandToRepeat() As IRepeatableLorviLinCommand
        ' If nothing has been applied yet, there is nothing to repeat.
        If LastApplied Is Nothing Then
            Return Nothing
        Else
            ' The repeat is tracked as RepeatedAction, so repeats are counted apart from the first
            ' cycling use.
            Return New SpecificRangeFormatCommand(Name, LastApplied, RepeatedAction)
        End If
    End Function

End Class
End Namespace
