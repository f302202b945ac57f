' Represents a void cross-reference: a hyperlink whose display text starts with the leading
' character checked in HyperlinkWrapper but which has no cross-reference screen tip, so it carries
' no target. Its reference properties return neutral values: zero for the ID, Guid.Empty for the
' GUID, and Nothing for the format. Writes to them throw NotSupportedException, and Update always
' throws. Only Text, ParentSlideIndex and MarkAsInvalid do real work. Marking invalid rewrites the
' range the same way the non-void case does and also records a usage statistic through
' StatsTracker.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Stats.Tracking


Namespace PowerPoint.CrossReferencing.Common.Wrappers
    Public Class VoidCrossReference
        Implements ICrossReference

        Private ReadOnly _hyperlink As IHyperlink


        Public Property ReferencedSlideID As Integer Implements ICrossReference.ReferencedSlideID
            Get
                Return 0
            End Get
            Set(value As Integer)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Property ReferencedSlideGuid As Guid Implements ICrossReference.ReferencedSlideGuid
            Get
                Return Guid.Empty
            End Get
            Set(value As Guid)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Property Format As CrossReferenceFormat Implements ICrossReference.Format
            Get
                Return Nothing
            End Get
            Set(value As CrossReferenceFormat)
                Throw New NotSupportedException()
            End Set
        End Property

        Public ReadOnly Property Text As String Implements ICrossReference.Text
            Get
                Return _hyperlink.Text
            End Get
        End Property

        Public ReadOnly Property ParentSlideIndex As Integer Implements ICrossReference.ParentSlideIndex
            Get
                Return ParentSlideHelper.GetParentSlideIndexOrZero(_hyperlink.TextRange)
            End Get
        End Property


        Public Sub New(hyperlink As IHyperlink)
            ' This guard keeps non-void links out. A hyperlink can never pass both wrappers'
            ' checks, because IsVoidCrossReference requires the screen-tip test to fail.
            If Not hyperlink.IsVoidCrossReference Then _
                    Throw New ArgumentException($"{NameOf(hyperlink)} is not a void cross-reference.")

            _hyperlink = hyperlink
        End Sub

        Public Sub MarkAsInvalid() Implements ICrossReference.MarkAsInvalid
            HyperlinkCreator.CreateInvalid(_hyperlink.TextRange, HyperlinkWrapper.InvalidReferenceMarker)
            ' Tracking runs only after CreateInvalid returns, so nothing is recorded if rewriting
            ' the range throws.
            StatsTracker.TrackSingleAction(LorviLinActions.PPTVoidCrossReferenceMarkedAsInvalid)
        End Sub

        Public Sub Update(referenceableSlide As IReferenceableSlide) Implements ICrossReference.Update
            ' A void reference has no target or format to rebuild from, so callers must use
            ' MarkAsInvalid for it instead.
            Throw New InvalidOperationException("A void cross-reference cannot be updated.")
        End Sub
    End Class
End Namespace
