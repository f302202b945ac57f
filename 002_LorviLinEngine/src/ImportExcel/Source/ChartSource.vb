' Represents a chart sheet as an import source, wrapping the chart in a ChartWrapper rather than a
' worksheet wrapper. Its width comes from the chart area, it is never treated as hidden, no
' visibility prompt applies, and resizing is refused with a message.
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.Source
Public Class ChartSource
    Inherits ChartSourceBase

    Public Overrides ReadOnly Property SourceType As ExportTypes

#Region "Implemented"

    Friend Sub New(id As ExportID, chart As MsExcel.Chart)
        MyBase.New(Tools.ToolsExcel.GetWorkbook(chart), chart, New ChartWrapper(chart), id)
        _SourceType = ExportTypes.Chart
    End Sub

    Public Overrides ReadOnly Property Width As Double
        Get
            Dim chArea As MsExcel.ChartArea = Chart.ChartArea
            Return chArea.Width
        End Get
    End Property

    Protected Overrides Function GetChartName() As String
        Return Chart.Name
    End Function

    Public Overrides ReadOnly Property IsRangeTotallyHidden As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function SpecificResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean
        ' Resizing is never performed: the user sees an action-impossible message and False is
        ' returned.
        UserDialog.ShowMsgBox(Messages.Instance.Excel.ChartCannotBeresized, vbExclamation, Messages.Instance.Common.TitleActionImpossible)
        Return False
    End Function

    Public Overrides Sub CopyData(pictureAppearance As MsExcel.XlPictureAppearance)
        Dim picCopier As New Tools.PictureCopier(pictureAppearance)
        ' The picture is copied directly, with no unhiding step, since a chart sheet has no
        ' underlying cells.
        CopiedAsBitmap = picCopier.CopyPictureAsDisplayedImproved(Chart, Application)
    End Sub

    Public Overrides Sub AskToMakeRangeVisibleIfNeeded()
    End Sub

#End Region

End Class
End Namespace
