' Filter option for a last-update time interval. The friendly interval text becomes the name and
' id, and the interval itself builds the filter and drives sorting.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Helpers.TimeIntervalModule

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public Class LastUpdateDateFilterViewModel
        Inherits BaseFilterViewModel

        ''' <summary>
        ''' Kept beside the display name so filtering and sorting use the interval, not its text.
        ''' </summary>
        Private ReadOnly _friendlyTimeInterval As TimeInterval
        Public Overrides ReadOnly Property Name As String

        Public Sub New(friendlyTimeInterval As TimeInterval)
            Name = GetFriendlyTimeIntervalToDisplay(friendlyTimeInterval)
            _friendlyTimeInterval = friendlyTimeInterval
        End Sub

        Public Overrides Function GetFilter() As IFilter
            Return New LastUpdateDateFilter(_friendlyTimeInterval)
        End Function

        Public Overrides Function GetId() As String
            Return Name.ToString
        End Function

        ''' <summary>
        ''' Sorts by the intervals' own ordering, not by their display text, so the list follows
        ''' interval order whatever the wording or language.
        ''' </summary>
        Public Overrides Function CompareTo(otherObj As Object) As Integer
            Dim other = TryCast(otherObj, LastUpdateDateFilterViewModel)
            If other Is Nothing Then Return 1
            Return _friendlyTimeInterval.CompareTo(other._friendlyTimeInterval)
        End Function
    End Class
End Namespace
