' Resolves a single-cell R1C1 reference on a worksheet. It first tries the A1 form and falls back
' to the raw R1C1 text after logging an error.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ExcelReferences

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.RangeLocations
Public Class CellLocation
    Implements IRangeLocation

    Private ReadOnly _cellReference As R1C1Reference

    Public Sub New(cellReference As R1C1Reference)
        _cellReference = cellReference
    End Sub

    Public Function GetRange(worksheet As Worksheet) As Range Implements IRangeLocation.GetRange
        Try
            ' A failure inside ToA1 is caught here in the same way as a rejected address.
            Return worksheet.Range(_cellReference.ToA1().Value)
        Catch
            Log.Error(
                $"[{NameOf(CellLocation)}] Failed to get source cell in A1 reference style, now trying in R1C1.")
            Return worksheet.Range(_cellReference.Value)
        End Try
    End Function
End Class
End Namespace
