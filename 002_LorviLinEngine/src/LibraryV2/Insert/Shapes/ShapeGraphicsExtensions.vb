Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Insert.Shapes
    Public Module ShapeGraphicsExtensions
        ''' <summary> Whether the shape is a vector graphic (an inserted or linked SVG). </summary>
        <Extension>
        Public Function IsGraphics(shape As Shape) As Boolean
            Return shape.Type = MsoShapeType.msoGraphic OrElse shape.Type = MsoShapeType.msoLinkedGraphic
        End Function
    End Module
End Namespace
