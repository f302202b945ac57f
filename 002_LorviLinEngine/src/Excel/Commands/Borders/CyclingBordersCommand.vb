' Applies border styles from the active style library entry to a selected range or chart part, and
' keeps whichever style each call applied. GetCommandToRepeat turns that kept style into a fixed
' SpecificBordersCommand, so a repeat reproduces the last result rather than choosing again from
' the list.
Imports LorviLin.Common.Utils.LinguisticUtils
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.Borders
    Public Class CyclingBordersCommand : Inherits RepeatableRangeOrChartCommand

        ''' <summary>
        ''' Set by either action and stays Nothing until one has run; GetCommandToRepeat depends on
        ''' this.
        ''' </summary>
        Private _lastAppliedStyle As LineStyle

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Apply a different borders style with each call
        ''' Styles are taken from the active style in the style library of the current workbook (i.e. [Custom] - default style)
        ''' </summary>
        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As LorviLin.Engine.ExcelToolbox.Undo.RangeUndo.UserRangeConfirmation)

            Dim borderStyles As List(Of LineStyle) = StyleLibrary.GetActiveStyle().BorderFormatList

            ' The formatter chooses the style from the list and returns it; storing it here is
            ' what makes a later repeat possible.
            _lastAppliedStyle = RangesFormatter.ApplyLineStyleFromList(range, borderStyles, userConfirmation, False)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSCustomBorders)

        End Sub

        Protected Overrides Sub ChartAction(selection As Object)

            _lastAppliedStyle = ExcelToolbox.Charts.ChartFormatter.ApplyBordersToChartPart(selection)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartCustomBorders)

        End Sub


        Public Overrides Function GetCommandToRepeat() As IRepeatableLorviLinCommand

            ' Nothing means no border has been applied yet, so there is nothing to repeat.
            If _lastAppliedStyle Is Nothing Then Return Nothing

            Return New SpecificBordersCommand(Me.Name, _lastAppliedStyle)

        End Function
    End Class

End Namespace
