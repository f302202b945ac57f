' Combines several IFilter instances so that a link passes only when every inner filter accepts
' it. Two aggregates are equal when their inner filter lists match element by element and in the
' same order.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class AggregateFilterIntersection
        Implements IFilter

        Private ReadOnly _filters As List(Of IFilter)

#Region "Constructor"
        Public Sub New(filters As List(Of IFilter))
            _filters = filters
        End Sub
#End Region

#Region "IFilter implementation"

        Public Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            ' All returns True for an empty list, so an aggregate with no inner filters accepts
            ' every link.
            Return _filters.All(Function(filter) filter.IsValid(linkWithAssociatedSlide))
        End Function

#End Region

        Public Overrides Function Equals(toCompare As Object) As Boolean
            If toCompare Is Nothing Then Return False

            Dim otherFilter As AggregateFilterIntersection = TryCast(toCompare, AggregateFilterIntersection)
            If otherFilter Is Nothing Then Return False

            Return _filters.SequenceEqual(otherFilter._filters)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal sequences always have equal counts, so hashing by count stays consistent with
            ' Equals.
            Return _filters.Count
        End Function
    End Class
End Namespace
