Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Slide"/>: the agenda's shapes, found by the ID that their tags hold.
    ''' </summary>
    Public Module PptSlideTocShapeExtensions

        ''' <summary>The slide's shapes whose ID tag holds <paramref name="id"/>; none when no ID is given.</summary>
        <Extension>
        Public Function GetShapesByIdInTags(slide As Slide, id As String) As IEnumerable(Of Shape)
            If id Is Nothing Then Return Enumerable.Empty(Of Shape)()
            Return slide.Shapes.Cast(Of Shape)().ToList().GetShapeListFromTag(PowerpointToolbox.TOCV3.TocTemplateShape.IDTagKey, id)
        End Function

    End Module
End Namespace
