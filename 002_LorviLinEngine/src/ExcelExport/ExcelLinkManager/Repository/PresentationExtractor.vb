' Reads the slides of a PowerPoint presentation and the exported links on them, sending every call
' that touches the presentation through the injected dispatcher. GetSlides supplies the slide list
' that GetLinksInSlides then expands, pairing each link with the slide it came from.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.SlideOrLayout
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common

Namespace ExcelExport.ExcelLinkManager.Repository
Public Class PresentationExtractor
    Implements IPresentationExtractor

    Private ReadOnly _presentation As Presentation
    Private ReadOnly _mainThreadDispatcher As IThreadDispatcher


    Public Sub New(presentation As Presentation, mainThreadDispatcher As IThreadDispatcher)
        _presentation = presentation
        _mainThreadDispatcher = mainThreadDispatcher
    End Sub

    Public Function GetSlides() As List(Of Slide) Implements IPresentationExtractor.GetSlides
        Return _mainThreadDispatcher.Dispatch(Function() _presentation.SlideList())
    End Function

    Public Function GetLinksInSlides(slides As List(Of Slide)) As List(Of LinkWithAssociatedSlide) Implements IPresentationExtractor.GetLinksInSlides
        ' Dispatches once per slide rather than once for the whole list, then flattens the
        ' per-slide results in slide order. An empty slide list gives an empty result.
        Return slides.SelectMany(Function(slide) _mainThreadDispatcher.Dispatch(Function() GetLinkWithAssociatedSlides(slide))).ToList()
    End Function

    Private Shared Function GetLinkWithAssociatedSlides(slide As Slide) As List(Of LinkWithAssociatedSlide)
        ' The third constructor argument is left as Nothing for every pair built here.
        Return PowerPointApplicationWrapper.GetExportedItemsFromSlide(slide).Select(Function(link) New LinkWithAssociatedSlide(link, slide, Nothing)).ToList()
    End Function
End Class
End Namespace
