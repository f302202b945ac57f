' A filter that accepts every link. Any two instances compare equal and share a constant hash
' code.
Namespace ExcelExport.ExcelLinkManager.Filters
    ''' <summary>
    ''' Useful filter (for instance when an aggregate filter is empty)
    ''' </summary>
    Public Class AlwaysValidFilter
        Implements IFilter

        Public Function IsValid(linkWithAssociatedSlide As Repository.LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            Return True
        End Function

        Public Overrides Function Equals(toCompare As Object) As Boolean
            ' TypeOf also matches subclasses, so any derived instance counts as equal too, which
            ' fits the fixed hash of zero.
            Return toCompare IsNot Nothing AndAlso TypeOf toCompare Is AlwaysValidFilter
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 0
        End Function
    End Class
End Namespace
