Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    ''' <summary>
    ''' Node of a library document of texts; adding stores the selected text.
    ''' </summary>
    Friend Class RangeViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddText
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.TooltipAddText

        Public Overrides ReadOnly Property AddCommand As ICommand
            Get
                Return AddThroughEditorCommand("Add text", Nothing, Function() New Publish.WordPublisher.Range.RangeEditor(CachedStorageUnit.NameWithoutExtension, CachedStorageUnit.ParentFolderPath))
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
