' Locates a range within a given worksheet.
Imports Microsoft.Office.Interop.Excel

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.RangeLocations
    Public Interface IRangeLocation
        Function GetRange(worksheet As Worksheet) As Range
    End Interface
End Namespace
