Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish
    ''' <summary>
    ''' A slide inserted individually from the library is linked to its source when published in a
    ''' linked deck. Forbidding clears its individual-slide flag, so the linked tagger leaves it
    ''' unlinked; allowing sets the flag back.
    ''' </summary>
    Public Class LibraryIndividualSlideEnabling
        Implements ILibraryIndividualSlideEnabling

        Private Const IndividualSlideTag As String = "LorviLinIndividualSlide"

        Public Sub ForbidLinking(slides As IEnumerable(Of Slide)) Implements ILibraryIndividualSlideEnabling.ForbidLinking
            SetIndividualSlideFlag(slides, False)
        End Sub

        Public Sub AllowLinking(slides As IEnumerable(Of Slide)) Implements ILibraryIndividualSlideEnabling.AllowLinking
            SetIndividualSlideFlag(slides, True)
        End Sub

        Private Shared Sub SetIndividualSlideFlag(slides As IEnumerable(Of Slide), value As Boolean)
            For Each slide In slides
                slide.Tags.Add(IndividualSlideTag, value.ToString)
            Next
        End Sub
    End Class
End Namespace
