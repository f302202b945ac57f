Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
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
                Return New AdminCommand(AddressOf AddAsync, "Add sheets", UserIsAdmin, Nothing, Nothing)
            End Get
        End Property

        Public Sub New(fileNameWithExtension As String, cachedStorageUnit As ICachedStorageUnit, parent As FolderViewModel)
            MyBase.New(fileNameWithExtension, cachedStorageUnit, parent)
        End Sub

        Private Async Function AddAsync() As Task
            Dim addedItem = Await New Publish.ExcelPublisher.Sheet.SheetDeckEditor(CachedStorageUnit.NameWithoutExtension, CachedStorageUnit.ParentFolderPath, False).AddAsync(CachedStorageUnit)
            ' The editor returns Nothing when nothing was added.
            If addedItem IsNot Nothing Then
                LastPublishAction.RecordActionOnItem(addedItem.Id, CachedStorageUnit.DistantPath, True)
            End If
        End Function
    End Class
End Namespace
