Namespace PowerBiV2.Model.Tag
    ''' <summary>
    ''' What the web component needs to embed the visual again: report id and URL, page, visual,
    ''' bookmark state (with its hash), locale and crop.
    ''' </summary>
    <Serializable>
    Public Class EmbeddingConfiguration
        Public Property Id As String
        Public Property EmbedUrl As String
        Public Property VisualPageName As String
        Public Property VisualName As String
        Public Property State As String
        Public Property StateHash As String
        Public Property Locale As String
        Public Property Crop As CropDimensions

        ''' <summary>
        ''' A copy holding the new bookmark state and its hash.
        ''' </summary>
        Public Function WithState(newState As String) As EmbeddingConfiguration
            Dim copy = DirectCast(MemberwiseClone(), EmbeddingConfiguration)
            copy.State = newState
            copy.UpdateStateHash()
            Return copy
        End Function

        Public Sub UpdateStateHash()
            StateHash = BookmarkService.GetHashFromEncodedString(State)
        End Sub
    End Class
End Namespace
