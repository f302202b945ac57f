' Shows or hides the preview of a cached library item through an item view model built for that
' item with the NoTrack action. Show and Hide do nothing more than run the view model's preview
' commands.
Imports LorviLin.Engine.LibraryV2
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace PowerpointToolbox.SlideCheck.Focusers
Friend Class LibraryItemTooltipFocuser
    Implements IFocuser

    Private ReadOnly _itemViewModel As ItemViewModel

    Public Sub New(cachedItem As ICache(Of IStoredItem), attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer)
        Me._itemViewModel = ItemViewModelFactory.CreateItemViewModel(cachedItem, Nothing, attachedWindowPopupDisplayer, Stats.Tracking.LorviLinActions.NoTrack)
    End Sub

    Public Sub Hide() Implements IFocuser.Hide
        Me._itemViewModel.HidePreviewCommand.Execute(Nothing)
    End Sub

    Public Sub Show() Implements IFocuser.Show
        ' The show command receives a non-empty string argument, while Hide passes Nothing to its
        ' command.
        Me._itemViewModel.ShowPreviewCommand.Execute("dummyNonEmptyText")
    End Sub
End Class
End Namespace
