Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' A target slide and a format, and the text they give: the slide's name, its section
    ''' number, its slide number, or the custom formula with #Name, #SectionNumber and
    ''' #SlideNumber replaced. Empty while either is missing.
    ''' </summary>
    Public Class InsertableCrossReference
        Implements IInsertableCrossReference

        Public ReadOnly Property ReferenceableSlide As IReferenceableSlide Implements IInsertableCrossReference.ReferenceableSlide
        Public ReadOnly Property Format As CrossReferenceFormat Implements IInsertableCrossReference.Format

        Public Sub New(referenceableSlide As IReferenceableSlide, format As CrossReferenceFormat)
            Me.ReferenceableSlide = referenceableSlide
            Me.Format = format
        End Sub

        Public ReadOnly Property Text As String Implements IInsertableCrossReference.Text
            Get
                If ReferenceableSlide Is Nothing OrElse Format Is Nothing Then Return String.Empty
                Select Case Format.Type
                    Case CrossReferenceFormatType.Name
                        Return ReferenceableSlide.Name
                    Case CrossReferenceFormatType.SectionNumber
                        Return ReferenceableSlide.SectionNumber
                    Case CrossReferenceFormatType.SlideNumber
                        Return ReferenceableSlide.SlideNumber.ToString()
                    Case Else
                        ' #SectionNumber and #SlideNumber go first, as #Name is no prefix of them.
                        Return If(Format.CustomFormula, String.Empty).
                            Replace("#SectionNumber", ReferenceableSlide.SectionNumber).
                            Replace("#SlideNumber", ReferenceableSlide.SlideNumber.ToString()).
                            Replace("#Name", ReferenceableSlide.Name)
                End Select
            End Get
        End Property
    End Class
End Namespace
