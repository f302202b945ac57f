Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    ''' <summary>
    ''' Node of a library presentation of slide decks; adding stores the selected slides as a new deck.
    ''' </summary>
    Friend Class SlideViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesAsDeck
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesAsDeck

        Public Overrides ReadOnly Property AddCommand As ICommand
            Get
                Return AddThroughEditorCommand("Add slides", New PowerpointEngineCheckList(True, True), Function() New Publish.PowerPointPublisher.SlideDeck.SlideDeckPresentationEditor(CachedStorageUnit.Name, CachedStorageUnit.ParentFolderPath, New SubsectionMarkers.SubsectionMarkersHandler()))
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
