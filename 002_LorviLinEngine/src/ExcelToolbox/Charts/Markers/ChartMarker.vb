Imports Microsoft.Office.Core
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Markers

    ''' <summary>
    ''' A marker is a hidden shape inside the chart, found by its name, whose alternative text holds
    ''' what the marker records. It travels with the chart when the chart is copied or saved.
    ''' </summary>
    Friend Module ChartMarker

        ''' <summary>Replaces any marker of that name by one holding altText.</summary>
        Public Sub MarkChart(chart As Microsoft.Office.Interop.Excel.Chart, markerName As String, altText As String)
            GetMarkerShape(chart, markerName)?.Delete()
            Dim marker As Microsoft.Office.Interop.Excel.Shape = chart.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 1, 1)
            marker.Name = markerName
            marker.AlternativeText = altText
            marker.Visible = MsoTriState.msoFalse
        End Sub

        ''' <summary>Nothing when the chart has no such marker, or its shapes can't be read.</summary>
        Public Function GetMarkerShape(chart As Microsoft.Office.Interop.Excel.Chart, markerName As String) As Microsoft.Office.Interop.Excel.Shape
            If Not ExcelChartExtensions.IsChartShapesAvailable(chart) Then Return Nothing
            For Each shape As Microsoft.Office.Interop.Excel.Shape In chart.Shapes
                If shape.Name = markerName Then Return shape
            Next
            Return Nothing
        End Function

        Public Function GetMarkerContent(chart As Microsoft.Office.Interop.Excel.Chart, markerName As String) As String
            Return GetMarkerShape(chart, markerName)?.AlternativeText
        End Function

        Public Function HasMarker(chart As Microsoft.Office.Interop.Excel.Chart, markerName As String) As Boolean
            Return GetMarkerShape(chart, markerName) IsNot Nothing
        End Function
    End Module
End Namespace
