Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    ''' <summary>
    ''' Node of a dynamic template; nothing can be added under it.
    ''' </summary>
    Friend Class DynamicTemplateViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddWorkbook
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.TooltipCannotAddWorkbook
        Public Overrides ReadOnly Property IsAddEnabled As Boolean = False
        Public Overrides ReadOnly Property AddCommand As ICommand = Nothing

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
