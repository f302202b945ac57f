Namespace Excel.Charts.Waterfall
    ''' <summary>
    ''' Tells whoever listens (the engine that asked for the chart) that a stacked waterfall was
    ''' created or rebuilt, so it can offer the chart's options.
    ''' </summary>
    Public Class StackedWaterfallCreatedNotifier
        Public Event StackedWaterfallCreated(chart As Microsoft.Office.Interop.Excel.Chart)

        Public Sub NotifyCreated(chart As Microsoft.Office.Interop.Excel.Chart)
            RaiseEvent StackedWaterfallCreated(chart)
        End Sub
    End Class
End Namespace
