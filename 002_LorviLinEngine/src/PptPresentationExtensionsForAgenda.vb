Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Public Module PptPresentationExtensionsForAgenda
    ''' <summary>
    ''' Gets the title slide of a presentation.
    ''' </summary>
    ''' <param name="presentation"></param>
    ''' <returns>The title slide of the given presentation or Nothing if the title slide doesn't exist.</returns>
    <Extension>
    Public Function GetTitleSlide(ByVal presentation As Microsoft.Office.Interop.PowerPoint.Presentation) _
        As Microsoft.Office.Interop.PowerPoint.Slide

        Dim tocItemProvider As PresentationAsTocItemProvider = New PresentationAsTocItemProvider()
        Dim tocItem As IPresentationAsTocItem = tocItemProvider.GetPresentationAsTocItem(presentation)
        ' Returns the first slide, in deck order, that the toc item treats as a title slide;
        ' Nothing when none matches or the deck is empty.
        Return presentation.Slides.ToList().FirstOrDefault(Function(sl) tocItem.IsTitleSlide(sl))

    End Function
End Module
