Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    ''' <summary>
    ''' Node of a storage unit of shapes, shared by all applications; adding stores the selected shapes.
    ''' </summary>
    Friend Class ShapeViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddShape
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.TooltipAddShape

        Public Overrides ReadOnly Property AddCommand As ICommand
            Get
                Return AddThroughEditorCommand("Add shape", Nothing, Function() New Publish.ShapePublisher.ShapeEditor(CachedStorageUnit.NameWithoutExtension, CachedStorageUnit.ParentFolderPath))
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
