' Locks or unlocks chosen slides by passing them through a separate .pptx file.
' SetLockedSlidesState saves a temporary copy that keeps only the selected slides. In that copy it
' either adds a full-slide transparent picture and a lock tag to each slide, or just writes an
' unlocked tag. It saves the copy to the destination path and then edits each slide in that file
' through OpenXmlSlidesLocker, skipping the title slide. UnlockSlides runs this with locking off
' into a temp file, opens it, and replaces each original slide with its unlocked copy.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PptSlideRangeExtensions
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports System.Threading
Imports LorviLin.Engine.Tools.Extensions.PptSlideExtensions

Namespace PowerPoint.ShapeManipulation.Locker
    Public Class SlideLocker
        Private Shared ReadOnly Property PixelName As String = PathHelper.Combine(FileSystem.ResourceFolder, "TransparentPixel.png")

        ''' <summary>
        ''' The temp file is opened read-write, not untitled and without a window. Its slides keep
        ''' the selection's relative order, because the copy only had unselected slides deleted. So
        ''' slide n of it matches the n-th selected slide by index.
        ''' </summary>
        Public Sub UnlockSlides(ByVal presentation As Presentation, ByVal slideRange As SlideRange)
            Dim application = presentation.Application
            Dim unlockedFile = FileSystem.CreateTempFileInfo(".pptx", False).FullName

            SetLockedSlidesState(presentation, slideRange, unlockedFile, False)

            Dim unlockedPresentation = application.Presentations.Open(unlockedFile, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)

            ' Get slides list
            Dim slides = slideRange.ToList

            ' Sort slides to process them in order
            Dim slidesSorted = slides.OrderBy(Function(slide) slide.SlideIndex).ToList()
            
            Dim nSlidesToCopy As Integer = slidesSorted.Count

            ' Copy & Paste slides to original presentation
            For iSlide = nSlidesToCopy To 1 Step -1
                ' Working backwards from the last selected slide keeps the indices of earlier ones
                ' valid. Example: with selected slides at 2 and 5, unlocked slide 2 is pasted at 6
                ' and old slide 5 is deleted, so the new slide sits at 5. Then unlocked slide 1 is
                ' pasted at 3 and old slide 2 is deleted.
                Dim iSlideToCopy = iSlide
                Dim iSlidePasteIndex = slidesSorted(iSlide - 1).SlideIndex

                ' Pasting just after the original and then deleting the original leaves the
                ' replacement at the original's index.
                unlockedPresentation.Slides(iSlideToCopy).CopyPasteFunctionToSlides(presentation.Slides, iSlidePasteIndex + 1)

                presentation.Slides(iSlidePasteIndex).Delete()
            Next
        End Sub

        ''' <summary>
        ''' An empty or null path, as returned by AskUserForOutputFilePath when the dialog is
        ''' cancelled, makes this do nothing.
        ''' </summary>
        Public Sub SetLockedSlidesState(ByVal presentation As Presentation, ByVal slideRange As SlideRange, ByVal destinationPath As String, ByVal lockSlides As Boolean)

            If String.IsNullOrEmpty(destinationPath) Then Return

            SlideLockerHelper.LogInfo("Start")

            ' A copy of the presentation is necessary. Especially for accomodating the tmp file used for unlocking.
            PreparePresentationCopy(presentation, slideRange, destinationPath, lockSlides)

            ' Waits one second after the copy has been saved and closed, before the file is read
            ' as OpenXml.
            Thread.Sleep(1000)

            ' The title slide's ID comes from the open presentation and is compared with each
            ' slide id in the file. When there is no title slide the value stays empty, so no
            ' slide is skipped.
            Dim titleSlideId = PptPresentationExtensionsForAgenda.GetTitleSlide(presentation)?.SlideID
            OpenXmlSlidesLocker.ForEachSlide(
                destinationPath, Sub(slideId, presentationPart)
                                     ' Skip title slide if any
                                     If titleSlideId.HasValue AndAlso titleSlideId = slideId.Id.Value Then
                                         Return
                                     End If

                                     OpenXmlSlidesLocker.SetLockedSlideState(slideId, presentationPart, lockSlides)
                                 End Sub)

            SlideLockerHelper.LogInfo("End")
        End Sub

        Private Sub PreparePresentationCopy(ByVal presentation As Presentation, ByVal slideRange As SlideRange, ByVal chosenPath As String, ByVal lockSlides As Boolean)
            ' Create a temp copy of the original presentation with all slides that are not selected removed from it
            Using temporaryCopy = TemporaryPresentation.FromCopyOf(presentation, PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
                Dim tmpPresentation = temporaryCopy.Presentation

                Dim slides = tmpPresentation.SlideList

                ' Each slide whose SlideID is not in the selection is deleted. The loop enumerates
                ' SlideList rather than the live Slides collection, and slideRange.ToList is
                ' rebuilt for every slide.
                For Each slide In slides
                    If Not slideRange.ToList.Any(Function(s) s.SlideID = slide.SlideID) Then slide.Delete()
                Next

                ' Add overlay image on all slides and lock them
                If lockSlides Then
                    SetupLockOverlayOnSlides(tmpPresentation)
                Else
                    ' Set tags on slides as unlocked slides
                    For Each slide As Slide In tmpPresentation.Slides
                        MarkSlideTagLocked(slide, False)
                    Next
                End If

                ' Save temp pptx as pptx file at chosen path
                tmpPresentation.SaveAs(chosenPath)

                ' Close presentation without saving it
                tmpPresentation.CloseWithoutSaving()
            End Using
        End Sub

        ''' <summary>
        ''' The title slide, agenda slides and section or subsection dividers get no overlay and no
        ''' lock tag.
        ''' </summary>
        Private Shared Sub SetupLockOverlayOnSlides(activePresentation As Presentation)
            Dim titleSlide = PptPresentationExtensionsForAgenda.GetTitleSlide(activePresentation)
            For Each slide As Slide In activePresentation.Slides
                If slide.IsAgendaSlideOrSectionOrSubsectionDivider OrElse
                    (titleSlide IsNot Nothing AndAlso titleSlide.SlideID = slide.SlideID) Then Continue For

                ' Put an invisible picture overlay on top of the slide
                PutTransparentImageOnSlide(slide)

                ' Move title placeholder above overlay
                MoveTitlePlaceholderAboveOverlay(slide)

                ' Set tags on slides
                MarkSlideTagLocked(slide, True)
            Next
        End Sub

        ''' <summary>
        ''' The Boolean is stored as its string form under a fixed tag name. Unlocking writes this
        ''' tag on every slide of the copy, including the ones that locking skips.
        ''' </summary>
        Private Shared Sub MarkSlideTagLocked(slide As Slide, ByVal lockSlide As Boolean)
            slide.Tags.Add("LorviLinIsSlideLocked", lockSlide)
        End Sub

        ''' <summary>
        ''' The Slides overload goes through Range() to the private SlideRange overload. Every
        ''' overload tests the IsLocked extension and returns False for an empty set.
        ''' </summary>
        Public Shared Function HasLockedSlides(ByVal slides As Slides) As Boolean
            Return HasLockedSlides(slides.Range())
        End Function

        Public Shared Function HasLockedSlides(ByVal slides As IList(Of Slide)) As Boolean
            Return slides.Any(Function(slide) slide.IsLocked)
        End Function

        Private Shared Function HasLockedSlides(ByVal slideRange As SlideRange) As Boolean
            Return slideRange.ToList.Any(Function(slide) slide.IsLocked)
        End Function

        Private Shared Sub PutTransparentImageOnSlide(ByVal slide As Slide)
            ' The picture is embedded, not linked, and sized to the page from origin 0,0, so it
            ' covers the whole slide. It is then brought to the front and given the shared
            ' OverlayShapeName.
            Dim shape = slide.Shapes.AddPicture(PixelName,
                                                MsoTriState.msoFalse,
                                                MsoTriState.msoTrue,
                                                0,
                                                0,
                                                slide.TryGetParentPresentation.PageSetup.SlideWidth,
                                                slide.TryGetParentPresentation.PageSetup.SlideHeight)
            shape.BringToFront()
            shape.SaferSetName(SlideLockerHelper.OverlayShapeName, "Unnamed Shape")
        End Sub

        Private Shared Sub MoveTitlePlaceholderAboveOverlay(ByVal slide As Slide)
            ' The shapes are copied to a list first because BringToFront changes their order.
            ' Bringing each title placeholder forward after the overlay puts it above the overlay.
            Dim shapes = slide.Shapes.ToList

            For Each shape In shapes
                If Not shape.IsTitlePlaceholder Then Continue For
                shape.BringToFront()
            Next
        End Sub
    End Class
End Namespace
