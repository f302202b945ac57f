' Resolves a rectangular range whose two corners come from other locations on the same worksheet.
' Corners at B2 and D5 give B2:D5.
Imports Microsoft.Office.Interop.Excel

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.RangeLocations
Public Class CompositeRangeLocation
    Implements IRangeLocation

    Private ReadOnly _rangeLocation1 As IRangeLocation
    Private ReadOnly _rangeLocation2 As IRangeLocation

    Public Sub New(rangeLocation1 As IRangeLocation, rangeLocation2 As IRangeLocation)
        _rangeLocation1 = rangeLocation1
        _rangeLocation2 = rangeLocation2
    End Sub

    Public Function GetRange(worksheet As Worksheet) As Range Implements IRangeLocation.GetRange
        Return worksheet.Range(_rangeLocation1.GetRange(worksheet), _rangeLocation2.GetRange(worksheet))
    End Function
End Class
End Namespace
