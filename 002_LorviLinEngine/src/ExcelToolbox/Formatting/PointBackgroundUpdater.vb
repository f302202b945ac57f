Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' Used for points of line, scatter and radar series. The selection is already the Point, so it
    ''' is formatted directly.
    ''' </summary>
    Friend Class PointBackgroundUpdater
        Inherits BackgroundUpdaterBase(Of MsExcel.Point)

        Public Sub New(selection As Object)
            MyBase.New(selection)
        End Sub

        Protected Overrides Function GetPartToFormat(selection As Object) As MsExcel.Point
            Return selection
        End Function

        Protected Overrides Sub RemoveBackground(element As MsExcel.Point)
            ' We can't have a fill pattern for a data point. Setting the marker foreground or background, sets the marker style with all of them
            element.MarkerForegroundColorIndex = MsExcel.XlColorIndex.xlColorIndexNone
            ' Both marker colours are cleared, so neither is left over when the cycle ends.
            element.MarkerBackgroundColorIndex = MsExcel.XlColorIndex.xlColorIndexNone
        End Sub
    End Class
End Namespace
