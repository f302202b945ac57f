' Shows a workbook storage unit under a folder node in the library tree, reusing the base
' storage-unit behavior and overriding only the add-item members so that nothing can be added
' beneath it.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    Friend Class WorkbookViewModel
        Inherits StorageUnitViewModel

#Region "Add (Create) Item"
        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddWorkbook
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.TooltipCannotAddWorkbook
        ''' <summary>
        ''' Adding is disabled here, so no add command is supplied either.
        ''' </summary>
        Public Overrides ReadOnly Property IsAddEnabled As Boolean = False
        Public Overrides ReadOnly Property AddCommand As ICommand = Nothing
#End Region

        ''' <summary>
        ''' All three arguments pass unchanged to the base constructor.
        ''' </summary>
        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
