' Exposes a hyperlink that ScreenTipHelper recognises as a cross-reference through the
' ICrossReference interface, and holds no state beyond the wrapped IHyperlink. The referenced
' slide ID is parsed from and written back into the link's sub-address through SubAddressHelper.
' The slide GUID and display format both live in the screen tip and go through ScreenTipHelper.
' Each setter rewrites the whole string on the hyperlink. Update rebuilds the hyperlink on the
' same text range from the target slide and the current format, while MarkAsInvalid overwrites the
' range with the invalid-reference marker.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion


Namespace PowerPoint.CrossReferencing.Common.Wrappers
    Public Class NonVoidCrossReference
        Implements ICrossReference

        Private ReadOnly _hyperlink As IHyperlink


        Public Property ReferencedSlideID As Integer Implements ICrossReference.ReferencedSlideID
            Get
                Return SubAddressHelper.GetSlideId(_hyperlink.SubAddress)
            End Get
            Set(value As Integer)
                ' Reads the current sub-address, passes it with the new ID to SubAddressHelper,
                ' and writes the result back.
                _hyperlink.SubAddress = SubAddressHelper.ReplaceSlideId(_hyperlink.SubAddress, value)
            End Set
        End Property

        Public Property ReferencedSlideGuid As Guid Implements ICrossReference.ReferencedSlideGuid
            Get
                Return ScreenTipHelper.GetGuid(_hyperlink.ScreenTip)
            End Get
            Set(value As Guid)
                _hyperlink.ScreenTip = ScreenTipHelper.ReplaceGuid(_hyperlink.ScreenTip, value)
            End Set
        End Property

        Public Property Format As CrossReferenceFormat Implements ICrossReference.Format
            Get
                Return ScreenTipHelper.GetFormat(_hyperlink.ScreenTip)
            End Get
            Set(value As CrossReferenceFormat)
                ' GUID and format share one screen tip, so each setter starts from the current tip
                ' rather than building a new one.
                _hyperlink.ScreenTip = ScreenTipHelper.ReplaceFormat(_hyperlink.ScreenTip, value)
            End Set
        End Property

        Public Sub New(hyperlink As IHyperlink)
            ' Guarantees that every instance wraps a recognised non-void cross-reference; void
            ' links belong in VoidCrossReference instead.
            If Not hyperlink.IsNonVoidCrossReference Then _
                    Throw New ArgumentException($"{NameOf(hyperlink)} is either not a cross-reference, or is a void cross-reference")

            _hyperlink = hyperlink
        End Sub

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

        Public Sub MarkAsInvalid() Implements ICrossReference.MarkAsInvalid
            HyperlinkCreator.CreateInvalid(_hyperlink.TextRange, HyperlinkWrapper.InvalidReferenceMarker)
        End Sub

        Public Sub Update(referenceableSlide As IReferenceableSlide) Implements ICrossReference.Update
            ' Format is read from the existing screen tip before the hyperlink is recreated, so an
            ' update retargets the slide but keeps the chosen format.
            Dim insertableCrossReference As New InsertableCrossReference(referenceableSlide, Format)
            HyperlinkCreator.Create(_hyperlink.TextRange, insertableCrossReference, HyperlinkCreationMode.Update)
        End Sub
    End Class
End Namespace
