' Shows the manage-tags dialog modally for a tags view model. It packages the user's confirmation
' together with the dialog's resulting tags for TagManager.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views

Namespace LibraryV2.TagsManagement
    Friend Class UserInteraction
        Implements IUserInteraction

        Public Function ShowViewAndGetInteractionResult(tagsViewModel As ITagsViewModel, localCache As ILocalCache, numberOfItemsToUpdate As Integer) As InteractionResult Implements IUserInteraction.ShowViewAndGetInteractionResult
            If Engine.IsExcel Then Engine.Instance.DoEvents(True)

            Dim manageTagsWindowViewModel = New ManageTagsWindowViewModel(tagsViewModel, localCache, numberOfItemsToUpdate)
            Dim window = New ManageTagsWindow(manageTagsWindowViewModel)
            ' The window is shown with no owner, and only a result of True counts as confirmation.
            Dim confirmed = window.SaferShowDialogWithOwner(Nothing).Is(True)

            ' The dialog's tags are returned even on cancel, so callers must check UserConfirmed
            ' before using them.
            Return New InteractionResult(confirmed, manageTagsWindowViewModel.Tags)
        End Function
    End Class
End Namespace
