' Reads and writes the Power BI link tag on a PowerPoint shape, either as a single value or as
' tag-value pairs.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service
    Public Interface IShapeTagService
        Function GetPowerBiLinkTagValue(shape As Shape) As String
        Function GetPowerBiLinkTag(shape As Shape) As IEnumerable(Of (tag As String, value As String))
        Sub AddPowerBiLinkTag(shape As Shape, tagValue As String)
    End Interface
End Namespace
