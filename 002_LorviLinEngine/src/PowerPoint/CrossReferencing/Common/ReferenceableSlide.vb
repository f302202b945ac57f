Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' A slide that cross-references may point to, under the name and section number its outline
    ''' node shows. Its Guid is kept in a tag of the slide, so it follows the slide when it is
    ''' copied into another presentation. Two of them are equal when they are the same slide.
    ''' </summary>
    Public Class ReferenceableSlide
        Implements IReferenceableSlide

        Public Const GuidTagName As String = "LORVILIN_CROSS_REFERENCE_GUID"

        Private ReadOnly _slide As Slide

        Public ReadOnly Property Name As String Implements IReferenceableSlide.Name
        Public ReadOnly Property SectionNumber As String Implements IReferenceableSlide.SectionNumber

        Public Sub New(slide As Slide, name As String, sectionNumber As String)
            _slide = slide
            Me.Name = name
            Me.SectionNumber = If(sectionNumber, String.Empty)
        End Sub

        ''' <summary>Guid.Empty until one is given.</summary>
        Public Property Guid As Guid Implements IReferenceableSlide.Guid
            Get
                Dim value As Guid
                Return If(Guid.TryParse(_slide.Tags(GuidTagName), value), value, Guid.Empty)
            End Get
            Set(value As Guid)
                _slide.Tags.Add(GuidTagName, value.ToString("D"))
            End Set
        End Property

        Public ReadOnly Property SlideID As Integer Implements IReferenceableSlide.SlideID
            Get
                Return _slide.SlideID
            End Get
        End Property

        Public ReadOnly Property SlideNumber As Integer Implements IReferenceableSlide.SlideNumber
            Get
                Return _slide.SlideNumber
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ReferenceableSlide)
            Return other IsNot Nothing AndAlso other.SlideID = SlideID
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return SlideID
        End Function
    End Class
End Namespace
