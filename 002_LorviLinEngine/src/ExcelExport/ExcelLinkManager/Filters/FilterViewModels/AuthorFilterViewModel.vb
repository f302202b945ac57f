' Filter option for a single author: the author string is both the display name and the id. It
' builds an AuthorFilter for that name.
Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public Class AuthorFilterViewModel
        Inherits BaseFilterViewModel

        Public Overrides ReadOnly Property Name As String

        Public Sub New(author As String)
            Name = author
        End Sub

        Public Overrides Function GetFilter() As IFilter
            Return New AuthorFilter(Name)
        End Function

        Public Overrides Function GetId() As String
            Return Name.ToString
        End Function

        ''' <summary>
        ''' Any object that is not an author option, including Nothing, makes this compare as
        ''' greater. Otherwise the order is culture-aware string order of the names.
        ''' </summary>
        Public Overrides Function CompareTo(otherObj As Object) As Integer
            Dim other = TryCast(otherObj, AuthorFilterViewModel)
            If other Is Nothing Then Return 1
            Return Name.CompareTo(other.Name)
        End Function
    End Class
End Namespace
