Namespace PowerBiV2.Model.Tag
    ''' <summary>
    ''' What the update pane shows of a linked visual: its name, its workspace and its filters.
    ''' </summary>
    <Serializable>
    Public Class LinkMetadata
        Public Property VisualName As String
        Public Property WorkspaceName As String
        Public Property Filters As Object

        ''' <summary>
        ''' A copy holding the filters the last capture applied.
        ''' </summary>
        Public Function WithUpdatedFilters(newFilters As Object) As LinkMetadata
            Dim copy = DirectCast(MemberwiseClone(), LinkMetadata)
            copy.Filters = newFilters
            Return copy
        End Function
    End Class
End Namespace
