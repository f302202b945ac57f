' Clears borders from a selected range or chart part. It records the reset under the same dropdown
' tracking actions that SpecificBordersCommand uses, tagged with NoBorderMetadata.
Imports LorviLin.Engine.Excel.MiseEnPage.GalleryBorder
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Stats.Tracking

Namespace Excel.Commands.Borders
    Public Class ResetBordersCommands : Inherits RepeatableRangeOrChartCommand

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range,
                                            userConfirmation As RangeUndo.UserRangeConfirmation)
            RangesFormatter.ApplyNoBorder(range)
            ' The metadata is what separates a reset from a specific border choice in the stats,
            ' since both share this action.
            StatsTracker.TrackSingleAction(LorviLinActions.XLSCustomBordersDropdown, CustomBordersMetaData.NoBorderMetadata)
        End Sub


        Protected Overrides Sub ChartAction(selection As Object)

            ExcelToolbox.Charts.ChartFormatter.ApplyNoBorderToChartPart(selection)
            ' The chart path mirrors the range path, with the chart-specific action and the same
            ' metadata.
            StatsTracker.TrackSingleAction(LorviLinActions.XLSChartCustomBordersDropdown, CustomBordersMetaData.NoBorderMetadata)

        End Sub

    End Class

End Namespace
