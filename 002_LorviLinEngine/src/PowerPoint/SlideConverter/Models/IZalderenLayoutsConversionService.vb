' Computes LayoutConversionModel lists for a target presentation from either a list of slides or a
' list of LayoutModel source layouts, so it offers two entry points with the same result type.
Namespace PowerPoint.SlideConverter.Models
Public Interface IZalderenLayoutsConversionService
    Function ComputeConversionsForEachLayout(slides As List(Of Microsoft.Office.Interop.PowerPoint.Slide), targetPres As Microsoft.Office.Interop.PowerPoint.Presentation) As List(Of LayoutConversionModel)
    Function ComputeConversionsForEachLayoutType(sourceLayouts As List(Of LayoutModel), targetPres As Microsoft.Office.Interop.PowerPoint.Presentation) As List(Of LayoutConversionModel)
End Interface
End Namespace
