' Carries the outcome of a tag-editing interaction: whether the user confirmed it and the tags
' view model they edited.
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.TagsManagement
    Friend Class InteractionResult
        Public ReadOnly Property UserConfirmed As Boolean
        Public ReadOnly Property Tags As ITagsViewModel

        Public Sub New(userConfirmed As Boolean, tags As ITagsViewModel)
            Me.UserConfirmed = userConfirmed
            Me.Tags = tags
        End Sub
    End Class
End Namespace
