Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions

    ''' <summary>The slide that holds a shape.</summary>
    <HideModuleName>
    Public Module PptShapeSlideExtensions

        ''' <summary>Nothing for a shape of a layout or a master.</summary>
        <Extension()>
        Public Function ParentSlide(shape As Shape) As Slide
            Return TryCast(shape.Parent, Slide)
        End Function

        <Extension()>
        Public Function SlideId(shape As Shape) As Integer
            Return shape.ParentSlide().SlideID
        End Function
    End Module
End Namespace
