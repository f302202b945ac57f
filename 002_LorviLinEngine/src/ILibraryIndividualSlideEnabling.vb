' Two opposite operations on the same kind of input, a sequence of interop Slides: forbid or allow
' linking.
Imports Microsoft.Office.Interop.PowerPoint

Public Interface ILibraryIndividualSlideEnabling
    Sub ForbidLinking(slides As IEnumerable(Of Slide))
    Sub AllowLinking(slides As IEnumerable(Of Slide))
End Interface
