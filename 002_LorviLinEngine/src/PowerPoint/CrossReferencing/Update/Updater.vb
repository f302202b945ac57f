' Walks every cross-reference in the presentation and either re-targets it to its matching
' referenceable slide or marks it invalid when no slide matches. Duplicate slides from the
' inventory are removed so that repeated entries don't count as separate matches.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Update
    Public Class Updater
        Private ReadOnly _referenceableSlides As IEnumerable(Of IReferenceableSlide)
        Private ReadOnly _presentation As IPresentation

        Public Sub New(presentation As IPresentation,
                       slidesInventory As ISlidesInventory)
            ' Ensure unicity
            _referenceableSlides = slidesInventory.ReferenceableSlides.Distinct()
            _presentation = presentation
        End Sub

        Public Sub Update()
            For Each crossReference In _presentation.CrossReferences
                BreakOrUpdate(crossReference)
            Next
        End Sub

        Private Sub BreakOrUpdate(crossReference As ICrossReference)
            Dim referenceableSlide = GetCorrespondingSlideOrNothing(crossReference)
            If referenceableSlide Is Nothing Then
                crossReference.MarkAsInvalid()
            Else
                crossReference.Update(referenceableSlide)
            End If
        End Sub

        Private Function GetCorrespondingSlideOrNothing(crossReference As ICrossReference) As IReferenceableSlide
            ' SingleOrDefault returns Nothing when no slide matches. It throws
            ' InvalidOperationException when two distinct slides both satisfy CorrespondsTo, so a
            ' reference must correspond to at most one slide. The deferred Distinct re-reads the
            ' inventory on each call.
            Return _referenceableSlides.SingleOrDefault(Function(referenceableSlide) crossReference.CorrespondsTo(referenceableSlide))
        End Function
    End Class
End Namespace
