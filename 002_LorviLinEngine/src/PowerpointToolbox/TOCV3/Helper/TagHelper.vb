Namespace PowerpointToolbox.TOCV3.Helper
    Public NotInheritable Class TagHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' True for the IDs of the template shapes that hold a section's or a subsection's title
        ''' on the agenda and the dividers.
        ''' </summary>
        Public Shared Function IsSectionOrSubSectionTitle(templateShapeId As String) As Boolean
            Return templateShapeId = "SECTIONTITLE" OrElse templateShapeId = "SUBSECTIONTITLE"
        End Function
    End Class
End Namespace
