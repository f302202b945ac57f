Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.CrossReferencing.Update
    ''' <summary>
    ''' The slides of the table of contents (sections, subsections and plain slides) that are
    ''' still in the presentation, under the names and numbers the outline shows.
    ''' </summary>
    Public Class TocSlidesInventory
        Implements ISlidesInventory

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation
        Private ReadOnly _toc As ITocItem

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, toc As ITocItem)
            _presentation = presentation
            _toc = toc
        End Sub

        Public ReadOnly Property ReferenceableSlides As IEnumerable(Of IReferenceableSlide) Implements ISlidesInventory.ReferenceableSlides
            Get
                Return Descendants(_toc).OfType(Of TocItem)().
                    Select(Function(item) ToReferenceableSlide(item)).
                    Where(Function(slide) slide IsNot Nothing).
                    ToList()
            End Get
        End Property

        Private Shared Iterator Function Descendants(item As ITocItem) As IEnumerable(Of ITocItem)
            For Each child In item.Children
                Yield child
                For Each descendant In Descendants(child)
                    Yield descendant
                Next
            Next
        End Function

        Private Function ToReferenceableSlide(item As TocItem) As IReferenceableSlide
            If item.SlideId <= 0 Then Return Nothing
            Dim slide = _presentation.Slides.FindBySlideID(item.SlideId)
            If slide Is Nothing Then Return Nothing
            Return New ReferenceableSlide(slide, item.Name, TryCast(item, Section)?.SectionNumberString)
        End Function
    End Class
End Namespace
