' Shared base for builders that create or rebuild waterfall charts, leaving the chart work to
' subclasses through CreateWaterfallFromRange and UpdateWaterfallFromRange. The entry points wrap
' those calls so that an exception becomes an error box and a log entry, and the call returns
' False. UpdateWaterfallSourceData identifies the kind of waterfall a chart is and asks the user
' for a new source range. It then rebuilds the chart through a StackedWaterfallBuilder set up for
' that kind, and records a usage statistic only when the rebuild succeeds.
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Excel.Charts
Imports LorviLin.Engine.Excel.Charts.Waterfall

Namespace ExcelToolbox.Charts.Waterfall
    Friend MustInherit Class WaterfallBuilderBase
        Implements IChartBuilder

        Public MustOverride ReadOnly Property LorviLinAction As Stats.Tracking.LorviLinActions Implements IChartBuilder.LorviLinAction

        Protected MustOverride Function UpdateWaterfallFromRange(sourceRange As MsExcel.Range,
                                                                 waterfallToUpdate As MsExcel.Chart) As Boolean
        Protected MustOverride Function CreateWaterfallFromRange(sourceRange As MsExcel.Range) As Boolean

        Public Function TryCreateChartFromSelection() As Boolean Implements IChartBuilder.TryCreateChartFromSelection
            Try
                Dim app As MsExcel.Application = Engine.Excel.Application
                ' The selection may be something other than cells; TryCast then yields Nothing and
                ' the user is asked to select a range.
                Dim sourceRange As MsExcel.Range = TryCast(app.Selection, MsExcel.Range)
                If sourceRange IsNot Nothing Then
                    Return CreateWaterfallFromRange(sourceRange)
                Else
                    UserDialog.ShowMsgBox(Messages.Instance.CustomCharts.WrongWaterfallSelectionRange,
                                        MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                        MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
                End If
                Return False
            Catch ex As Exception
                UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
                Log.Error($"WaterfallBuilderBase TryCreateWaterfallFromSelection", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Wraps an update so failures are reported and logged rather than thrown;
        ''' UpdateWaterfallSourceData calls it on the builder it creates.
        ''' </summary>
        Private Function TryUpdateWaterfall(waterfall As MsExcel.Chart, newSourceRange As MsExcel.Range) As Boolean
            Try
                Return UpdateWaterfallFromRange(newSourceRange, waterfall)
            Catch ex As Exception
                UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
                Log.Error($"WaterfallBuilderBase TryUpdateWaterfall", ex)
                Return False
            End Try
        End Function

        Friend Shared Sub UpdateWaterfallSourceData(chart As MsExcel.Chart, notifier As StackedWaterfallCreatedNotifier)
            Log.Info("ChartsUpdater, UpdateWaterfallSourceData: start")

            ' A chart counts as simple only when its marker says so and all seven helper series
            ' exist. Otherwise it must carry a stacked marker to go on.
            Dim isSimpleWaterfall As Boolean = Markers.ChartTypeMarker.IsSimpleWaterfall(chart) AndAlso HasExpectedWaterfallSeries(chart)
            If Not isSimpleWaterfall AndAlso Not Markers.ChartTypeMarker.IsAnyKindOfStackedWaterfall(chart) Then
                UserDialog.ShowMsgBox(Messages.Instance.CustomCharts.ChartIsNotAWaterfall,
                                    MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
                Log.Info("ChartsUpdater, UpdateWaterfallSourceData: aborted because selected chart is not a Waterfall")
                Return
            End If

            Dim sourceRange As MsExcel.Range = Tools.ToolsExcel.GetSourceRangeFromUser
            ' A Nothing range ends the update without a message or a statistic.
            If sourceRange Is Nothing Then
                Return
            End If
            Log.Info($"ChartsUpdater, UpdateWaterfallSourceData: updating from {sourceRange.Address(, , MsExcel.XlReferenceStyle.xlA1)}")

            Dim options As StackedWaterfallOptions

            ' Simple waterfalls are rebuilt by the stacked builder with pillars and variations
            ' consolidated, and old stacked ones with neither. Current stacked ones reuse the
            ' options read from the chart itself.
            If isSimpleWaterfall Then
                options = New StackedWaterfallOptions() With {.ConsolidatePillars = True, .ConsolidateVariations = True}
            ElseIf Markers.ChartTypeMarker.IsOldStackedWaterfall(chart) Then
                options = New StackedWaterfallOptions() With {.ConsolidatePillars = False, .ConsolidateVariations = False}
            ElseIf Markers.ChartTypeMarker.IsStackedWaterfall(chart) Then
                options = StackedWaterfall.GetOptions(chart)
            Else
                Exit Sub
            End If

            Dim wfBuilder As New StackedWaterfallBuilder(options, notifier)

            Dim updateDone As Boolean = wfBuilder.TryUpdateWaterfall(chart, sourceRange)
            If Not updateDone Then
                Exit Sub
            End If
            ' Reached only when TryUpdateWaterfall reports success.
            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.XLSChangeWaterfallSourceData)
        End Sub

        ''' <summary>
        ''' Turns a validation failure into a dialog, so subclasses get a plain True or False.
        ''' </summary>
        Protected Shared Function ContentIsValid(sourceRange As MsExcel.Range, dataSubRange As MsExcel.Range) As Boolean
            Dim valid As (Boolean, String) = SourceDataValidation.IsContentValidForWaterfallCreation(sourceRange,
                                                                                                     dataSubRange)
            If Not valid.Item1 Then
                UserDialog.ShowMsgBox(valid.Item2,
                                    MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                    MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Looking up a missing series by name throws a COMException, so the first absent name
        ''' makes the result False.
        ''' </summary>
        Private Shared Function HasExpectedWaterfallSeries(chart As MsExcel.Chart) As Boolean
            Dim seriesCollection As MsExcel.SeriesCollection = chart.SeriesCollection()
            Try
                seriesCollection.Item("Intermediary Results")
                seriesCollection.Item("Supporting Values")

                seriesCollection.Item("Positive Variations above x-Axis")
                seriesCollection.Item("Positive Variations below x-Axis")
                seriesCollection.Item("Negative Variations above x-Axis")
                seriesCollection.Item("Negative Variations below x-Axis")
                seriesCollection.Item("Label Position")
            Catch ex As System.Runtime.InteropServices.COMException
                Return False
            End Try
            Return True
        End Function
    End Class

End Namespace
