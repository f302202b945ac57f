' Keeps a link when its last update date falls in the chosen time interval relative to now. Two
' filters are equal when they hold the same interval.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Helpers.TimeIntervalModule
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class LastUpdateDateFilter
        Implements IFilter

        Private ReadOnly _friendlyTimeInterval As TimeInterval

        Public Sub New(friendlyTimeInterval As TimeInterval)
            _friendlyTimeInterval = friendlyTimeInterval
        End Sub

        Public Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            ' DateTime.Now is read on each call, so the same link can pass or fail depending on
            ' when filtering runs.
            Return [Is](linkWithAssociatedSlide.LastUpdateDate, _friendlyTimeInterval, DateTime.Now)
        End Function

        Public Overrides Function Equals(toCompare As Object) As Boolean
            If toCompare Is Nothing Then Return False
            Dim other = TryCast(toCompare, LastUpdateDateFilter)
            If other Is Nothing Then Return False
            Return _friendlyTimeInterval.Equals(other._friendlyTimeInterval)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the interval's integer value, which matches Equals: equal intervals give
            ' equal hashes.
            Return CInt(_friendlyTimeInterval)
        End Function
    End Class
End Namespace
