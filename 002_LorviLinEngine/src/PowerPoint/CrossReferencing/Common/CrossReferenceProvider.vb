' Merges two separate event sources, the chosen cross-reference format and the slide picked in the
' outline, into one current state, and raises CrossReferenceChanged whenever either changes. The
' constructor only subscribes, so nothing is known until each provider raises its Changed event.
' Consumers read the properties after the event fires, and InsertableCrossReference pairs
' whichever slide and format were last received.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.OpenXmlTools

Namespace PowerPoint.CrossReferencing.Common
    Public Class CrossReferenceProvider
        Implements ICrossReferenceProvider

        Private _referenceableSlide As IReferenceableSlide
        Private _format As CrossReferenceFormat
        Public Event CrossReferenceChanged() Implements ICrossReferenceProvider.CrossReferenceChanged
        Private _isInsertable As Boolean

        Private _referencedObjectType As ReferencedObjectType

        Public ReadOnly Property InsertableCrossReference As IInsertableCrossReference Implements ICrossReferenceProvider.InsertableCrossReference
            Get
                ' Built fresh on every read from the current slide and format, so it reflects the
                ' latest updates, but separate reads do not return the same object.
                Return New InsertableCrossReference(_referenceableSlide, _format)
            End Get
        End Property

        Public ReadOnly Property IsInsertable As Boolean Implements ICrossReferenceProvider.IsInsertable
            Get
                Return _isInsertable
            End Get
        End Property

        Public ReadOnly Property HasSelection As Boolean Implements ICrossReferenceProvider.HasSelection
            Get
                ' This is False until the slide provider first reports, and again after it reports
                ' no slide.
                Return _referenceableSlide IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ReferencedObjectType As ReferencedObjectType Implements ICrossReferenceProvider.ReferencedObjectType
            Get
                Return _referencedObjectType
            End Get
        End Property

        Public Sub New(crossReferenceFormatProvider As ICrossReferenceFormatProvider, referenceableSlideProvider As IReferenceableSlideProvider)
            AddHandler crossReferenceFormatProvider.Changed, AddressOf UpdateFormat
            AddHandler referenceableSlideProvider.Changed, AddressOf UpdateReferenceableSlide
        End Sub


        ''' <summary>
        ''' All three slide-related fields are replaced before the event is raised, so a listener
        ''' never sees a new slide together with the previous insertable flag or object type.
        ''' </summary>
        Private Sub UpdateReferenceableSlide(slide As IReferenceableSlide, enableInsert As Boolean, type As ReferencedObjectType)
            _referenceableSlide = slide
            _isInsertable = enableInsert
            _referencedObjectType = type
            RaiseEvent CrossReferenceChanged()
        End Sub

        Private Sub UpdateFormat(crossReferenceFormat As CrossReferenceFormat)
            _format = crossReferenceFormat
            RaiseEvent CrossReferenceChanged()
        End Sub
    End Class
End Namespace
