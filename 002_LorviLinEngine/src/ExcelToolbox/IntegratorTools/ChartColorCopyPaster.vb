' Copies the fill foreground color of one selected chart point and paints it onto another selected
' point. Copy and Paste both resolve the current Excel selection through GetSelectedPoint, which
' raises a user-facing message for anything that is not a single point. The color and a flag live
' in shared fields, so they persist across calls, and Paste refuses to run until Copy has set the
' flag.
Imports LorviLin.Common
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.IntegratorTools
    Friend Class ChartColorCopyPaster

        Private Shared _color As Integer
        Private Shared _initialized As Boolean

        Private Shared Function GetSelectedPoint() As Point
            Dim selectedObj As Object = Engine.Excel.Application.Selection
            ' When a Series is selected, the object returned by its Points property is accepted
            ' only if it is itself a Point; otherwise the whole-series message is thrown.
            If TypeOf selectedObj Is Series Then
                Dim selection As Series = CType(selectedObj, Series)
                Dim selectionPoint As Object = selection.Points
                If TypeOf selectionPoint Is Point Then
                    Return CType(selectionPoint, Point)
                Else
                    Throw New Exceptions.ErrorMessageException("Please select a Single Point in the chart (not a whole Series)")
                End If
            End If
            Dim selectedPoint As Point = TryCast(selectedObj, Point)
            If selectedPoint Is Nothing Then Throw New Exceptions.ErrorMessageException("Please select a Point in the chart (a single element in a Series)")
            Return selectedPoint
        End Function

        Public Shared Sub Copy()
            Dim selection As Point = GetSelectedPoint()
            _color = selection.Format.Fill.ForeColor.RGB
            ' The separate flag is needed because any Integer, including 0, is a possible RGB
            ' value, so _color alone cannot show whether Copy has run.
            _initialized = True
        End Sub

        Public Shared Sub Paste()
            If Not _initialized Then Throw New Exceptions.ErrorMessageException("Please Copy a color first")
            Dim selection As Point = GetSelectedPoint()
            selection.Format.Fill.ForeColor.RGB = _color
        End Sub
    End Class
End Namespace
