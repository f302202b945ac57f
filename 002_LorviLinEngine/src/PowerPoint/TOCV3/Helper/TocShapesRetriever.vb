' Finds agenda template shapes by their role within a list of shapes. Each public getter passes a
' fixed role name to one helper. The helper asks ToolsPpt.GetShapeListFromTag for the shapes whose
' NAME tag matches and returns the first of them, or Nothing when none match.
Imports LorviLin.Engine.Tools

Namespace PowerPoint.TOCV3.Helper
    Public Class TocShapesRetriever
        Public Shared Function GetSectionTitleShape(shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape)) As Microsoft.Office.Interop.PowerPoint.Shape
            Return GetShapeFromIdTagValue(shapes, "SECTIONTITLE")
        End Function

        Public Shared Function GetSubsectionTitleShape(shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape)) As Microsoft.Office.Interop.PowerPoint.Shape
            Return GetShapeFromIdTagValue(shapes, "SUBSECTIONTITLE")
        End Function

        Public Shared Function GetSlideTitleShape(shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape)) As Microsoft.Office.Interop.PowerPoint.Shape
            Return GetShapeFromIdTagValue(shapes, "SLIDETITLE")
        End Function

        Public Shared Function GetDrawAreaShape(shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape)) As Microsoft.Office.Interop.PowerPoint.Shape
            Return GetShapeFromIdTagValue(shapes, "DRAWAREA")
        End Function

        Private Shared Function GetShapeFromIdTagValue(shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape), tagValue As String) As Microsoft.Office.Interop.PowerPoint.Shape
            ' When several shapes share the tag value, the first one in the returned order is
            ' chosen.
            Return ToolsPpt.GetShapeListFromTag(shapes, "NAME", tagValue).FirstOrDefault()
        End Function

    End Class
End Namespace
