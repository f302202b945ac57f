' Opens the stacked waterfall options window for an embedded chart and keeps the most recently
' opened window in a module field. OpenContextualMenuWindow only overwrites that field and never
' closes a window it already tracks; that is left to ClosePreviouslyOpenContextualMenu. The Closed
' handler clears the field once the tracked window closes.
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.Tools.Extensions.ExcelChartExtensions

Namespace Excel.Charts.ContextualMenu
Public Module ChartsContextualMenuManager

#Region "Variables"


    Private _currentlyOpenContextualMenuWindow As StackedWaterfallContextualMenuWindow

#End Region

#Region "Public Methods"

    Public Sub OpenContextualMenuWindow(chart As Microsoft.Office.Interop.Excel.Chart)

        If Not ChartTypeMarker.IsStackedWaterfall(chart) OrElse chart.SaferIsInChartSheet() Then Exit Sub
        If Not StackedWaterfall.DataSourceExists(chart) Then Exit Sub
        If StackedWaterfall.HasOnlyOneDataSeries(chart) Then Exit Sub

        _currentlyOpenContextualMenuWindow = New StackedWaterfallContextualMenuWindow(chart)
        AddHandler _currentlyOpenContextualMenuWindow.Closed, AddressOf OnContextualMenuClosed
        _currentlyOpenContextualMenuWindow.Show()

    End Sub

    Private Sub OnContextualMenuClosed(sender As Object, e As EventArgs)
        Dim ContextualMenuWindow = DirectCast(sender, StackedWaterfallContextualMenuWindow)
        ' A window that has since been replaced by a newer one returns here without touching the
        ' field, so its closing cannot clear the reference to the window that is still open.
        If Not ContextualMenuWindow Is _currentlyOpenContextualMenuWindow Then Exit Sub

        _currentlyOpenContextualMenuWindow = Nothing
        RemoveHandler ContextualMenuWindow.Closed, AddressOf OnContextualMenuClosed
    End Sub


    Public Sub ClosePreviouslyOpenContextualMenu()
        If _currentlyOpenContextualMenuWindow IsNot Nothing Then _currentlyOpenContextualMenuWindow.Close()
    End Sub

#End Region

End Module
End Namespace
