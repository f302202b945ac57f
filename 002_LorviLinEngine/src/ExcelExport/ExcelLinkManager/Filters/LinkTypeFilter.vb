' Keeps a link when its stored export type is one of the given types. Equality compares the type
' lists.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class LinkTypeFilter
        Implements IFilter

        Private ReadOnly _linkTypes As ImportExcel.ExportTypes()

        Public Sub New(ParamArray linkTypes As ImportExcel.ExportTypes())
            _linkTypes = linkTypes
        End Sub

        Public Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            Return _linkTypes.Any(Function(lt) linkWithAssociatedSlide.LorviLinLink.StoredSourceInformation.Id.ExportType = lt)
        End Function

        Public Overrides Function Equals(toCompare As Object) As Boolean
            If toCompare Is Nothing Then Return False
            Dim other = TryCast(toCompare, LinkTypeFilter)
            If other Is Nothing Then Return False
            ' SequenceEqual is order-sensitive, so (Chart, ChartObject) and (ChartObject, Chart)
            ' are not equal.
            Return _linkTypes.SequenceEqual(other._linkTypes)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal sequences always have equal counts, so hashing by count stays consistent with
            ' Equals.
            Return _linkTypes.Count()
        End Function
    End Class
End Namespace
