' Stamps slides that were just inserted from a stored slide deck with library metadata through
' LibrarySlideInfo.Save. The slides are processed in slide order, with a one-based position and
' one insertion id shared by the whole batch. ManageTagsInInsertedSlides tags first and then
' passes the same slides to the blacklist manager, which is created for the client code read at
' construction.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Config.ClientSettings
Imports LorviLin.Engine.PowerPoint.Slides.StateManagement
Imports System.Guid

Namespace LibraryV2.Insert.Slides
    Friend Class SlideTagger
        Implements ISlideTagger

        Private ReadOnly _blackListedTagManager As BlackListedTagManager

        Public Sub New()
            _blackListedTagManager = New BlackListedTagManager(ClientSettingsHelper.GetClientCode)
        End Sub

        ''' <summary>
        ''' Tagging runs before the blacklist cleanup, so the cleanup sees the slides with their
        ''' library tags already written.
        ''' </summary>
        Public Sub ManageTagsInInsertedSlides(slideRange As SlideRange, storedSlideDeck As IStoredSlideDeck,
                                             distantPath As String) Implements ISlideTagger.ManageTagsInInsertedSlides
            TagSlides(slideRange, storedSlideDeck, distantPath)
            _blackListedTagManager.CleanTOCTagsIfBlacklisted(slideRange.ToList)
        End Sub

        Public Sub TagSlides(slideRange As SlideRange, storedSlideDeck As IStoredSlideDeck, distantPath As String) Implements ISlideTagger.TagSlides
            ' Slides are sorted by SlideIndex so the assigned positions follow the deck's order,
            ' whatever order the range gives them in.
            Dim slides = slideRange.ToList().OrderBy(Function(slide) slide.SlideIndex)
            Dim slidesCount As Int32 = slides.Count
            ' One Guid per call, so every slide tagged in this batch shares the same insertion id.
            Dim slideDeckInsertionId As Guid = NewGuid()
            ' Positions are one-based, and a skipped slide still uses up its number. With three
            ' slides where the second is already an individual library slide, the others get
            ' positions 1 and 3.
            For i As Int32 = 1 To slidesCount
                Dim slide = slides.ElementAtOrDefault(i - 1)
                If LibrarySlideInfo.IsIndividualSlideFromLibrary(slide, String.Empty) Then
                    Continue For
                End If
                ' A slide counts as individual when it is locked or when the batch holds exactly
                ' one slide.
                SlideTagger.TagSlide(slide, storedSlideDeck, slideDeckInsertionId, distantPath, i, slide.IsLocked OrElse slidesCount = 1)
            Next
        End Sub

        Private Shared Sub TagSlide(slide As Slide, cachedItem As IStoredSlideDeck, slideDeckInsertionId As Guid, distantPath As String, indexInSlideDeck As Int32, isIndividualSlide As Boolean)
            Dim slideName As String = cachedItem.Name
            Dim info = New LibrarySlideInfo(slideName, cachedItem.LastEditor, cachedItem.LastModificationDate,
                                            slideDeckInsertionId, indexInSlideDeck, cachedItem.Id,
                                            distantPath, isIndividualSlide)
            info.Save(slide)
        End Sub

        Public Sub ClearLibraryTags(slide As Slide) Implements ISlideTagger.ClearLibraryTags
            LibrarySlideInfo.ClearEditionInformation(slide)
        End Sub

        ''' <summary>
        ''' Always returns Nothing here; the method is Overridable.
        ''' </summary>
        Public Overridable Function GetLinkedSlideInformation(slide As Slide) As LibrarySlideInfo Implements ISlideTagger.GetLinkedSlideInformation
            Return Nothing
        End Function
    End Class
End Namespace
