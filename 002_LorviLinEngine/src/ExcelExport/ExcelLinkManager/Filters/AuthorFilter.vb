' Keeps only the links whose stored source user name equals one given author.
Namespace ExcelExport.ExcelLinkManager.Filters
Public Class AuthorFilter
    Implements IFilter

    Private ReadOnly _author As String

    Sub New(author As String)
        _author = author
    End Sub

    Public Function IsValid(linkWithAssociatedSlide As Repository.LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
        Return linkWithAssociatedSlide.LorviLinLink.StoredSourceInformation.UserName = _author
    End Function

    Public Overrides Function Equals(toCompare As Object) As Boolean
        If toCompare Is Nothing Then Return False
        Dim otherFilter = TryCast(toCompare, AuthorFilter)
        If otherFilter Is Nothing Then Return False
        ' String.Equals compares ordinally and is case-sensitive, so authors differing only in
        ' case count as different filters.
        Return _author.Equals(otherFilter._author)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Equal strings have equal lengths, so this agrees with Equals.
        Return _author.Length
    End Function
End Class
End Namespace
