' Reads and writes the slide tags that mark table-of-contents slides and section and subsection
' divider slides in the presentation held by the IPresentationAsTocItem given to the constructor.
' The insert methods create a slide from a configured layout at a given index and then tag it.
' Section dividers get a SECTION uid, a NAME, and marker tags for unnumbered and appendix status.
' Subsection dividers get a SUBSECTION uid, a level and a NAME. TOC slides get TOCSLIDE, which
' GlobalTocSlideExists later looks for. Slide classification and TOC item building are passed on
' to SlideTypeHelper and TocItemsBuilder.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options
Namespace PowerpointToolbox.TOCV3
Public Class SlideDAL
    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem


    ''' <summary>
    ''' Resolved from the wrapped item on every access, so it always follows whatever Pres currently
    ''' returns.
    ''' </summary>
    Private ReadOnly Property Presentation() As Presentation
        Get
            Return _presentationAsTocItem.Pres
        End Get
    End Property


    Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    ''' <summary>
    ''' Returns True at the first tag named TOCSLIDE on any slide, whatever its value. A
    ''' presentation with no slides, or with no such tag, gives False.
    ''' </summary>
    Friend Function GlobalTocSlideExists() As Boolean

        For Each sli As Slide In Presentation.Slides
            Dim t = sli.Tags
            Dim i As Integer
            ' The Tags collection is 1-based, hence the loop from 1 to Count.
            For i = 1 To t.Count
                If t.Name(i) = "TOCSLIDE" Then
                    Return True
                End If
            Next i
        Next sli
        Return False
    End Function

    ''' <summary>
    ''' Reads the NAME tag that WriteSectionNameInDividerTag stores on both section and subsection
    ''' dividers.
    ''' </summary>
    Public Shared Function GetSectionName(slide As Slide) As String
        Dim t = slide.Tags
        Return t("NAME")
    End Function

    Public Overridable Function IsSlideTitleSlide(slide As Slide) As Boolean
        Return _presentationAsTocItem.IsTitleSlide(slide)
    End Function

    ''' <summary>
    ''' Uses the presentation item passed in, not the one this instance was built with.
    ''' </summary>
    Public Function GetSlideType(slide As Slide, presentationAsTocItem As IPresentationAsTocItem) As SlideType
        Return SlideTypeHelper.GetSlideType(slide, presentationAsTocItem)
    End Function

    Public Enum SlideType
        Slide
        SectionDivider
        SubSectionDivider
        SlideStartingSubSectionWithoutDivider
        TocSlide
    End Enum

    ''' <summary>
    ''' Builds a fresh TocItemsBuilder on each call, so no builder state carries over between calls.
    ''' </summary>
    Public Function GetTocItemsFromSlides(toc As IPresentationAsTocItem) As List(Of TocItem)
        Dim tocItemBuilder As New TocItemsBuilder(toc)

        Return tocItemBuilder.BuildTocItemsFromSlidesAndUpdateTocItems()
    End Function

    Public Function InsertSectionSlide(slideIndex As Integer, UID As Integer, name As String, sectionIsNumbered As Boolean,
                                       sectionIsAppendices As Boolean) _
        As Slide
        Log.Info("Inserting section slide : start", , "InsertSectionSlide")

        Dim usedLayouts As UsedLayouts = _presentationAsTocItem.tocOptions.UsedSlideLayouts

        Dim sectionLayout As UsedLayouts.TocLayout
        ' The appendix layout is used only when both conditions hold. For example, an appendices
        ' section whose appendix layout is not set falls back to SectionLayout.
        If sectionIsAppendices AndAlso usedLayouts.AppendixLayout.IsSet() Then
            sectionLayout = usedLayouts.AppendixLayout
        Else
            sectionLayout = usedLayouts.SectionLayout
        End If


        Dim sliSec As Slide = sectionLayout.CreateSlideFromLayout(_presentationAsTocItem.Pres, slideIndex)
        Log.Info("Inserting section slide : success", , "InsertSectionSlide")

        ' The integer UID is stored as tag text, so 12 becomes "12".
        sliSec.Tags.Add("SECTION", UID)
        Log.Info("Inserting section slide : store section name", , "InsertSectionSlide")

        WriteSectionNameInDividerTag(sliSec, name)

        ' Both flags are expressed as the presence or absence of a marker tag rather than as a tag
        ' value.
        StoreSectionNumberingStatus(sliSec, sectionIsNumbered)
        StoreSectionAppendicesStatus(sliSec, sectionIsAppendices)
        Return sliSec
    End Function

    Public Function InsertGlobalTocSlide(slideIndex As Integer, index As Integer) As Slide
        Dim sliToc As Slide = _presentationAsTocItem.tocOptions.UsedSlideLayouts.TocSlidesLayout.CreateSlideFromLayout(
            _presentationAsTocItem.Pres, slideIndex)
        ' The presence of this tag is what GlobalTocSlideExists detects. The index is kept only as
        ' its value.
        sliToc.Tags.Add("TOCSLIDE", index)

        Return sliToc
    End Function

    Public Function InsertSubSectionSlide(slideIndex As Integer, UID As Integer, name As String,
                                          subSectionLevel As Integer) As Slide

        Dim sliSubSec As Slide = _presentationAsTocItem.tocOptions.UsedSlideLayouts.SubsectionLayout _
            .CreateSlideFromLayout(_presentationAsTocItem.Pres, slideIndex)

        ' Subsection dividers get no numbering or appendix markers. Only the uid, level and name
        ' are tagged.
        sliSubSec.Tags.Add("SUBSECTION", UID)
        sliSubSec.Tags.Add("SUBSECTIONLEVEL", subSectionLevel)
        WriteSectionNameInDividerTag(sliSubSec, name)

        Return sliSubSec
    End Function

    ''' <summary>
    ''' Shared, so callers can write a divider name without an instance. GetSectionName reads it
    ''' back.
    ''' </summary>
    Public Shared Sub WriteSectionNameInDividerTag(slide As Slide, name As String)
        slide.Tags.Add("NAME", name)
    End Sub

    ''' <summary>
    ''' A numbered section is one without the marker, so True removes the marker only if it exists
    ''' and False adds it.
    ''' </summary>
    Public Sub StoreSectionNumberingStatus(sli As Slide, SecIsNumbered As Boolean)
        If SecIsNumbered Then
            If TagKeys.SlideTags.SlideHasTag(sli, "Ups_UnNumberedSection") Then
                TagKeys.SlideTags.RemoveTag(sli, "Ups_UnNumberedSection")
            End If
        Else
            sli.Tags.Add("Ups_UnNumberedSection", "LorviLin")
        End If
    End Sub

    ''' <summary>
    ''' The polarity is the reverse of numbering: appendix status means the marker is present. False
    ''' removes it only if it exists.
    ''' </summary>
    Public Sub StoreSectionAppendicesStatus(sli As Slide, SecIsAppendices As Boolean)
        If Not SecIsAppendices Then
            If TagKeys.SlideTags.SlideHasTag(sli, "Ups_IsAppendices") Then
                TagKeys.SlideTags.RemoveTag(sli, "Ups_IsAppendices")
            End If
        Else
            sli.Tags.Add("Ups_IsAppendices", "LorviLin")
        End If
    End Sub
End Class
End Namespace
