Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for lists of PowerPoint <see cref="Shape"/> and for <see cref="Shapes"/>.
    ''' </summary>
    Public Module PptShapeListExtensions

        ''' <summary>
        ''' The shapes that have the tag, with that value when one is given.
        ''' </summary>
        <Extension>
        Public Function GetShapeListFromTag(shapes As List(Of Shape), tagName As String, Optional tagValue As String = Nothing) As List(Of Shape)
            Return ToolsPpt.GetShapeListFromTag(shapes, tagName, tagValue)
        End Function

        <Extension>
        Public Function PlaceholderList(shapes As Shapes) As List(Of Shape)
            Return shapes.Placeholders.Cast(Of Shape)().ToList()
        End Function

    End Module
End Namespace
