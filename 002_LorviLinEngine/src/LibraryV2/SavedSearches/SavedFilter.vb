' Pairs a filter name with its FilterValues, both fixed once the instance is built.
Namespace LibraryV2.SavedSearches
    Public Class SavedFilter
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As FilterValues

        Public Sub New(filterName As String, filterValue As FilterValues)
            Name = filterName
            Value = filterValue
        End Sub
    End Class
End Namespace
