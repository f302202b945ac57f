Namespace PowerPoint.CrossReferencing.ViewModels.Outline
    ''' <summary>
    ''' Identifies an outline node across rebuilds of the tree, so expansion and selection recorded
    ''' in OutlineInfo stay with the same item. Two identifiers are equal when they name the same key.
    ''' </summary>
    Public Class NodeIdentifier

        Private ReadOnly _key As String

        Private Sub New(key As String)
            _key = key
        End Sub

        Public Shared Function From(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As NodeIdentifier
            Return New NodeIdentifier("Presentation:" & presentation.FullName)
        End Function

        Public Shared Function From(item As PowerpointToolbox.TOCV3.ITocItem) As NodeIdentifier
            Return New NodeIdentifier($"{item.GetType().Name}:{item.ParentSectionNumber}:{item.SectionNumber}")
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, NodeIdentifier)
            Return other IsNot Nothing AndAlso other._key = _key
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _key.GetHashCode()
        End Function
    End Class
End Namespace
