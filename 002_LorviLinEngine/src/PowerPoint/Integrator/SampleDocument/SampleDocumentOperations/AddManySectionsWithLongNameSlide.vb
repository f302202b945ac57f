' Appends a section divider slide with a long name and gives it check-info and comment boxes. It
' then appends three title-only slides, each starting a level-1 subsection. When the TOC options
' allow three levels, it also adds a level-2 subsection on the last slide. Each slide position is
' read from the live Slides count, so every new slide and subsection lands at the current end.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddManySectionsWithLongNameSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleOnlyLayout As CustomLayout
    Private ReadOnly _tocController As TocController

    Public Sub New(ByVal tocController As TocController, ByVal titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
        _tocController = tocController
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher, _
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync

        Dim presentationSlides As Slides = newPresentation.Slides
        _tocController.InsertSectionSlide(presentationSlides.Count + 1, Messages.Instance.SampleDocumentPPT.SectionWithLongName,
                                        True, False, True)
        ' Count is read after the insertion, so this is the last slide. With five slides before
        ' and one slide inserted, that is slide 6.
        Dim dividerSlide As Slide = newPresentation.Slides(presentationSlides.Count)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(dividerSlide,
                                                                            Messages.Instance.SampleDocumentPPT.DividerSlideCheckInfo, 0)

        SampleDocumentCreator.CreateCommentInfoTextBox(dividerSlide, nextY + 10)

        ' Continuing that example, the three subsections start on slides 7, 8 and 9.
        AddOneSubsectionWithOneSlide(_tocController, presentationSlides, _titleOnlyLayout, Messages.Instance.SampleDocumentPPT.SubSectionWithStandardName)

        AddOneSubsectionWithOneSlide(_tocController, presentationSlides, _titleOnlyLayout, Messages.Instance.SampleDocumentPPT.SubSectionWithLongName)

        AddOneSubsectionWithOneSlide(_tocController, presentationSlides, _titleOnlyLayout, Messages.Instance.SampleDocumentPPT.SubSectionForComparison)

        Dim canAddThirdLevelSection As Boolean = ThreeLevelTocHelper.IsThreeLevelTocAllowed(_tocController.Toc.tocOptions.CustomAlgoOptions)
        ' The third-level entry is attached to the last slide, which is the comparison
        ' subsection's slide (9 in the example), with level 2. When the options disallow three
        ' levels, nothing is added.
        If canAddThirdLevelSection Then
            _tocController.StartSubSection(presentationSlides.Count, Messages.Instance.SampleDocumentPPT.ThirdLevelSectionWithLongName, 2)
        End If

        Return TaskExtensions2.CompletedTask
    End Function

    Private Shared Sub AddOneSubsectionWithOneSlide(ByVal tocSystem As TocController,
                                                    ByVal presentationSlides As Slides,
                                                    ByVal titleOnlyLayout As CustomLayout,
                                                    ByVal subSectionName As String)
        ' The slide is appended first, so Count, read afterwards, is its index for
        ' StartSubSection.
        presentationSlides.AddSlide(presentationSlides.Count + 1, titleOnlyLayout)
        tocSystem.StartSubSection(presentationSlides.Count, subSectionName, 1)
    End Sub
End Class
End Namespace
