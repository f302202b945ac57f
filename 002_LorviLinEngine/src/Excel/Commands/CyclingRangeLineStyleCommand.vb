' Follows the cycling pattern for line styles. The formatter picks a style from Formats for the
' range, the chosen style is kept in LastApplied, and a repeat builds a command that reapplies
' that exact style.
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands
Public Class CyclingRangeLineStyleCommand
    Inherits UndoableRepeatableRangeCommand

    Private ReadOnly Property Formats As List(Of LineStyle)
    Private ReadOnly Property Action As LorviLinActions
    Private Property LastApplied As LineStyle

    Sub New(name As String, formats As List(Of LineStyle), action As LorviLinActions)
        MyBase.New(name)
        _Formats = formats
        _Action = action
    End Sub

    Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
        StatsTracker.TrackSingleAction(Action)
        LastApplied = RangesFormatter.ApplyLineStyleFromList(range, Formats, userConfirmation, EntireRows)
    End Sub

    Public Overrides Function GetCommandToRepeat() As IRepeatableLorviLinCommand
        If LastApplied Is Nothing Then
            Return Nothing
        Else
            ' Unlike the format cycle, the repeat reuses the same Action, so repeats count under
            ' the same statistic.
            Return New SpecificRangeLineStyleCommand(Name, LastApplied, Action)
        End If
    End Function

End Class
End Namespace
