Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' A section nested in a section: its own divider (or none), numbered within its parent
    ''' section (SectionNumberString such as "2.1"), at SubSectionLevel 1 or deeper.
    ''' </summary>
    Public Class SubSection
        Inherits Section

        ''' <summary>
        ''' Set by the tree build; Nothing for a sub-section placed before any section.
        ''' </summary>
        Public ParentSection As Section
        Public SubSectionLevel As Integer

        Public Overrides ReadOnly Property ParentSectionNumber As Integer
            Get
                Return If(ParentSection Is Nothing, 0, ParentSection.SectionNumber)
            End Get
        End Property

        Public Sub New(subSectionId As Integer, slideIndex As Integer, Optional subSectionLevel As Integer = 1)
            MyBase.New(subSectionId, slideIndex)
            Me.SubSectionLevel = subSectionLevel
            Level = 1 + subSectionLevel
            Type = TocItemType.SubSection
        End Sub
    End Class
End Namespace
