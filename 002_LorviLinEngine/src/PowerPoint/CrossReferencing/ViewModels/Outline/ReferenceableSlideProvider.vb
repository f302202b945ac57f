' Listens for cross-reference selections in the outline and republishes each one as a Changed
' event. The event carries the resolved slide, the insertable flag passed through unchanged, and
' the kind of object referenced, and a subscribed CrossReferenceProvider stores all three.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.ViewModels.Outline
    Public Class ReferenceableSlideProvider
        Implements IReferenceableSlideProvider

        Private ReadOnly _crossReferenceHelper As ICrossReferenceHelper = New CrossReferenceHelper()
        Public Event Changed(slide As IReferenceableSlide, enableInsert As Boolean, type As ReferencedObjectType) Implements IReferenceableSlideProvider.Changed

        Public Sub New(outlineViewModel As OutlineViewModel)
            AddHandler outlineViewModel.CrossReferenceSelectionChanged, AddressOf RaiseChanged
        End Sub

        Private Sub RaiseChanged(node As CrossReferenceNodeViewModel, canBeInserted As Boolean)
            Dim slide = _crossReferenceHelper.GetReferenceableSlide(node)
            Dim referencedObjectType = GetReferencedObjectType(node)
            RaiseEvent Changed(slide, canBeInserted, referencedObjectType)
        End Sub


        Private Shared Function GetReferencedObjectType(nodeViewModel As CrossReferenceNodeViewModel) As ReferencedObjectType
            ' No node gives Unknown, and a section or subsection maps to its own kind. Every other
            ' node, including table of contents slides, counts as a plain slide.
            If nodeViewModel Is Nothing Then Return ReferencedObjectType.Unknown
            If nodeViewModel.IsSection Then Return ReferencedObjectType.Section
            If nodeViewModel.IsSubsection Then Return ReferencedObjectType.Subsection
            Return ReferencedObjectType.PlainSlide
        End Function
    End Class
End Namespace
