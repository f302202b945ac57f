' Wraps one filter for the tombstone pane's sorting and filter list. The constructor copies the
' field's key, display name and type from the filter, and Selected stays writable for the view to
' toggle.
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    Public Class SortingFilterViewModel
#Region "Properties"

        Friend ReadOnly Property Key As String

        Public ReadOnly Property FriendlyName As String

        Public ReadOnly Property Type As FieldType

        Public ReadOnly Property Filter As IFilter

        Public Property Selected As Boolean

#End Region

        ''' <summary>
        ''' Reads filter.Field three times, so both the filter and its Field must be non-null. The
        ''' filter itself is also kept for later use.
        ''' </summary>
        Friend Sub New(filter As IFilter)
            Key = filter.Field.Name
            FriendlyName = filter.Field.FriendlyName
            Type = filter.Field.Type
            Me.Filter = filter
        End Sub
    End Class
End Namespace
