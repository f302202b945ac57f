Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.StorageUnit
    ''' <summary>
    ''' Node of a library workbook of sheet decks; adding stores the selected sheets as a new deck.
    ''' </summary>
    Friend Class SheetViewModel
        Inherits StorageUnitViewModel

        Public Overrides ReadOnly Property AddCtxMenuHeader As String = Messages.LibraryV2.UI.CtxMenuAddSelectedSheetsAsDeck
        Public Overrides ReadOnly Property AddTooltip As String = Messages.LibraryV2.UI.TooltipAddSelectedSheetsAsDeck

        Public Overrides ReadOnly Property AddCommand As ICommand
            Get
                Return AddThroughEditorCommand("Add sheets", Nothing, Function() New Publish.ExcelPublisher.Sheet.SheetDeckEditor(CachedStorageUnit.NameWithoutExtension, CachedStorageUnit.ParentFolderPath, False))
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub
    End Class
End Namespace
