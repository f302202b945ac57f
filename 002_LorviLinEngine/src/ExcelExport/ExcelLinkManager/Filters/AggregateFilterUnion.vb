' Combines link filters with OR logic, so a link passes if any inner filter accepts it, and treats
' two unions as equal when their inner filters match in order.
Namespace ExcelExport.ExcelLinkManager.Filters
Public Class AggregateFilterUnion
    Implements IFilter

    Private ReadOnly _filters As List(Of IFilter)

    Sub New(filters As List(Of IFilter))
        _filters = filters
    End Sub

    Public Function IsValid(linkWithAssociatedSlide As Repository.LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
        ' An empty list accepts every link, so no selected filters means no restriction.
        Return Not _filters.Any() OrElse _filters.Any(Function(filter) filter.IsValid(linkWithAssociatedSlide))
    End Function

    Public Overrides Function Equals(toCompare As Object) As Boolean
        If toCompare Is Nothing Then Return False
        Dim otherFilter = TryCast(toCompare, AggregateFilterUnion)
        If otherFilter Is Nothing Then Return False
        Return _filters.SequenceEqual(otherFilter._filters)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The count agrees with Equals, since equal sequences have equal lengths.
        Return _filters.Count
    End Function
End Class
End Namespace
