' Exposes the currently selected content template of a content source.
Imports LorviLin.ContentRepository.Tombstone

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Interface IContentSourceTemplates

        ReadOnly Property SelectedTemplate As TombstoneModel.IContentTemplate

    End Interface
End Namespace
