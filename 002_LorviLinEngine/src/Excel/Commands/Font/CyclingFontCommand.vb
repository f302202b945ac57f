' Applies a font from the active style's font list, plus the default font, to a selected range or
' chart part, and remembers the one applied. GetCommandToRepeat turns that into a
' SpecificFontCommand so a repeat reapplies the same font.
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking


Namespace Excel.Commands.Font
    Public Class CyclingFontCommand : Inherits RepeatableRangeOrChartCommand
        Private _lastUsedFontFormat As RngFormatItem

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As RangeUndo.UserRangeConfirmation)
            Dim styleFonts As List(Of RngFormatItem) = StyleLibrary.GetActiveStyle().GetFonts()
            Dim itemsToCycle() As RngFormatItem = {RngFont.GetDefaultFont()}
            ' Union keeps the style fonts first, adds the default only if no equal item is already
            ' present, and also drops duplicates. For example, fonts [A, B] with default D give
            ' [A, B, D], but if D equals B the list stays [A, B].
            Dim itemsList As List(Of RngFormatItem) = styleFonts.Union(itemsToCycle).ToList

            _lastUsedFontFormat = RangesFormatter.ApplyFormattingItemFromList(range, itemsList, userConfirmation, False)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSFontCycle)

        End Sub

        Protected Overrides Sub ChartAction(selection As Object)

            _lastUsedFontFormat = ExcelToolbox.Charts.ChartFormatter.ApplyFontToChartPart(selection)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartFontButton)
        End Sub

        Public Overrides Function GetCommandToRepeat() As IRepeatableLorviLinCommand

            If _lastUsedFontFormat Is Nothing Then Return Nothing

            Return New SpecificFontCommand(Name, _lastUsedFontFormat)

        End Function

    End Class
End Namespace
