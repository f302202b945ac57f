Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions

    ''' <summary>The id of the slide that holds a shape.</summary>
    <HideModuleName>
    Public Module PptShapeSlideExtensions

        <Extension()>
        Public Function SlideId(shape As Shape) As Integer
            Return shape.ParentSlide().SlideID
        End Function
    End Module
End Namespace
