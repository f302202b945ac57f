Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Presentation

Namespace Tools.Extensions.PowerPoint
    Public Module PptOpenXmlElementExtensions

        ''' <summary>
        ''' Gets the descendants of a given element type in a shape tree.
        ''' </summary>
        ''' <typeparam name="T">The element type.</typeparam>
        ''' <param name="shapeTree">The shape tree.</param>
        ''' <returns>The descendants of the given type.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGenericDescendants(Of T As OpenXmlElement)(shapeTree As ShapeTree) As IEnumerable(Of OpenXmlElement)
            ' The whole subtree is searched, including shapes nested in groups; results are typed
            ' as OpenXmlElement, so callers must cast.
            Return shapeTree.Descendants(Of T)()
        End Function

    End Module
End Namespace
