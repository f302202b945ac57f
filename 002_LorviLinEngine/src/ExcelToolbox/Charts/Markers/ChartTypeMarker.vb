' Identifies the product's own chart types in an Excel workbook by looking for a named marker
' shape on the chart, using one fixed name per chart type. Every public method first turns a
' Charting.ChartType into its marker name through GetMarkerName, then hands that name to
' ChartMarker, which adds, finds or reads the marker shape. The Is* helpers are built on
' HasMarker, so a chart's type depends only on which marker names are present. The older and newer
' stacked waterfall markers both count as a stacked waterfall.
Namespace ExcelToolbox.Charts.Markers

Public Module ChartTypeMarker

#Region "Constants"
    ''' <summary>
    ''' Each constant is the marker shape name for one chart type. The old stacked waterfall keeps
    ''' its own name, so charts tagged with it are still found by IsOldStackedWaterfall and
    ''' IsAnyKindOfStackedWaterfall.
    ''' </summary>
    Private Const OldStackedWaterfall As String = "LorviLinStackedBridgeIdSh"
    Private Const StackedWaterfall As String = "LorviLinStackedWaterfall"
    Private Const Bridge As String = "LorviLinBridgeIdSh"
    Private Const Marimekko As String = "LorviLinMarimekoIdSh"
    Private Const Scurve As String = "LorviLinScurveIdSh"
#End Region

#Region "Methods"

    ''' <summary>
    ''' The altText is passed through to ChartMarker.MarkChart together with the name resolved for
    ''' the type.
    ''' </summary>
    Public Sub MarkChart(chart As Microsoft.Office.Interop.Excel.Chart, type As Charting.ChartType, altText As String)
        Dim markerName As String = GetMarkerName(type)
        ChartMarker.MarkChart(chart, markerName, altText)
    End Sub

    ''' <summary>
    ''' If the chart has no marker shape for this type, the method returns without doing anything,
    ''' so calling it a second time has no effect.
    ''' </summary>
    Public Sub RemoveChartMarker(chart As Microsoft.Office.Interop.Excel.Chart, type As Charting.ChartType)
        Dim markerName As String = GetMarkerName(type)
        Dim shape As Microsoft.Office.Interop.Excel.Shape = ChartMarker.GetMarkerShape(chart, markerName)
        If shape Is Nothing Then
            Return
        End If
        shape.Delete()
    End Sub

    Public Function GetMarkerContent(chart As Microsoft.Office.Interop.Excel.Chart, type As Charting.ChartType) As String
        Dim markerName As String = GetMarkerName(type)
        Return ChartMarker.GetMarkerContent(chart, markerName)
    End Function

    Public Function HasMarker(chart As Microsoft.Office.Interop.Excel.Chart, type As Charting.ChartType) As Boolean
        Dim markerName As String = GetMarkerName(type)
        Return ChartMarker.HasMarker(chart, markerName)
    End Function

    ''' <summary>
    ''' Only the five listed ChartType values have marker names. Any other value throws
    ''' InvalidEnumArgumentException, so every public method taking a type throws for such a value.
    ''' </summary>
    Private Function GetMarkerName(chartType As LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType) As String
        Select Case chartType
            Case LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType.Bridge
                Return ChartTypeMarker.Bridge
            Case LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType.Marimekko
                Return ChartTypeMarker.Marimekko
            Case LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType.Scurve
                Return ChartTypeMarker.Scurve
            Case LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType.OldStackedWaterfall
                Return ChartTypeMarker.OldStackedWaterfall
            Case LorviLin.Engine.ExcelToolbox.Charts.Charting.ChartType.StackedWaterfall
                Return ChartTypeMarker.StackedWaterfall
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException("chartType")
        End Select
    End Function


    ''' <summary>
    ''' The chart is true if any of the five markers is present. OrElse stops at the first marker it
    ''' finds, so a chart carrying several markers is still reported once as true.
    ''' </summary>
    Public Function IsLorviLinChart(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return IsSimpleWaterfall(chart) OrElse
        IsMarimekko(chart) OrElse
        IsScurve(chart) OrElse
        IsOldStackedWaterfall(chart) OrElse
        IsStackedWaterfall(chart)
    End Function


    Private Function IsMarimekko(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return HasMarker(chart, Charting.ChartType.Marimekko)
    End Function

    Private Function IsScurve(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return HasMarker(chart, Charting.ChartType.Scurve)
    End Function

    Public Function IsSimpleWaterfall(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return HasMarker(chart, Charting.ChartType.Bridge)
    End Function

    Public Function IsOldStackedWaterfall(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return HasMarker(chart, Charting.ChartType.OldStackedWaterfall)
    End Function

    Public Function IsStackedWaterfall(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return HasMarker(chart, Charting.ChartType.StackedWaterfall)
    End Function

    ''' <summary>
    ''' Counts both the old and the new stacked waterfall marker, so callers do not have to check
    ''' the two separately.
    ''' </summary>
    Public Function IsAnyKindOfStackedWaterfall(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return ChartTypeMarker.IsOldStackedWaterfall(chart) OrElse ChartTypeMarker.IsStackedWaterfall(chart)
    End Function

    ''' <summary>
    ''' A waterfall is either the simple Bridge marker or either kind of stacked waterfall.
    ''' Marimekko and S-curve markers do not count.
    ''' </summary>
    Public Function IsWaterfall(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
        Return ChartTypeMarker.IsSimpleWaterfall(chart) OrElse ChartTypeMarker.IsAnyKindOfStackedWaterfall(chart)
    End Function

#End Region

End Module

End Namespace
