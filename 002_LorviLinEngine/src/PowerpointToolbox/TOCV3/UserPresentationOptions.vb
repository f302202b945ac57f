Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' The agenda choices the user makes for one presentation, saved with its TocContentOptions.
    ''' A choice left Nothing takes the template's capability (see TocContentOptions).
    ''' </summary>
    <Serializable>
    Public Class UserPresentationOptions
        Public Property SectionsHaveSlide As Boolean = True
        Public Property SubSectionsHaveSlide As Boolean?
        Public Property TOCSlidesContainSubsectionTitles As Boolean?
        Public Property TOCSlidesContainSlideTitles As Boolean?
        Public Property SectionDividersContainOwnSubSections As Boolean?
        Public Property SectionDividersContainOwnSlideTitles As Boolean?
        Public Property SubSectionDividersContainOwnSlideTitles As Boolean?
        Public Property DoNotCountHiddenSlidesInPagination As Boolean
        Public Property DisplayRemindersOnSlides As Boolean = True
    End Class
End Namespace
