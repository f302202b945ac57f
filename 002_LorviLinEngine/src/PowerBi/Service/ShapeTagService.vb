' Reads, adds and removes the one named tag that marks a PowerPoint shape as linked to Power BI.
' Lookup filters the shape's tags through IsPowerBiLinkTag, and the value getter takes the first
' match from that lookup.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerBi.Service
    Public Class ShapeTagService
        Implements IShapeTagService

        Public Function GetPowerBiLinkTagValue(shape As Shape) As String Implements IShapeTagService.GetPowerBiLinkTagValue
            Dim tags = GetPowerBiLinkTag(shape).ToList

            ' Returns Nothing when the shape carries no link tag.
            If (tags.Any) Then
                Return tags.First.Item2
            Else
                Return Nothing
            End If
        End Function
        
        Public Function GetPowerBiLinkTag(shape As Shape) As IEnumerable(Of (String, String)) Implements IShapeTagService.GetPowerBiLinkTag
            Return shape.Tags.ToEnumerable.Where(AddressOf IsPowerBiLinkTag)
        End Function
        
        Public Sub AddPowerBiLinkTag(shape As Shape, tagValue As String) Implements IShapeTagService.AddPowerBiLinkTag
            If shape Is Nothing Then
                ' A null shape is ignored without error here; BreakPowerBiLink has no such check.
                Return
            End If
            
            shape.Tags.Add(ShapeTagService.PowerBiLinkTagName, tagValue)
        End Sub

        Public Shared Sub BreakPowerBiLink(shape As Shape)
            shape.Tags.Delete(PowerBiLinkTagName)
        End Sub

        ''' <summary>
        ''' Takes the tag as a name/value tuple, matching the elements produced by the ToEnumerable
        ''' extension on the shape's tags.
        ''' </summary>
        Private Shared Function IsPowerBiLinkTag(tag As (Name As String, Value As String)) As Boolean
            Return tag.Name = PowerBiLinkTagName
        End Function

        Private Const PowerBiLinkTagName = "LORVILIN_POWERBI_LINK"
    End Class
End Namespace
