' Exposes a stored Excel sheet deck in the library pane as a deck item. It supplies the type name,
' tracking actions, edit checks and alert options that the inherited rename, delete and edit flow
' reads. It also builds the insert command, the drop overlay and the editor for that deck. The
' constructor hands the cached item to the base class and also keeps it under its sheet-deck type,
' which the insert command and CreateEditor both read.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.ExcelPublisher.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
Friend Class ExcelSheetDeckItemViewModel
    Inherits DeckItemViewModel

    Protected Overrides ReadOnly Property TypeName As String = "sheet deck"
    Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameSheetDeck
    Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteSheetDeck
    Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.LibEditSheetDeck
    ''' <summary>
    ''' Editing requires an active workbook, while the work-group and protected-sheet tests are
    ''' turned off. As a property initializer, this list is built once per instance.
    ''' </summary>
    Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New ExcelEngineCheckList(True, False) With {
        .CheckForNotWkGroup = False,
        .CheckForProtectedSheet = False,
        .CheckForActiveWb = True
    }
    Protected Overrides ReadOnly Property EditDeleteCommandOptions As LibraryActionOptions = New LibraryActionOptions With {.DisplayAlerts = False}
    Private ReadOnly Property CachedItem As ICache(Of IStoredSheetDeck)

    Public Overrides ReadOnly Property InsertCommand As ICommand
        Get
            ' Every read of InsertCommand builds a new check list and a new command. Insertion
            ' requires an active workbook and passes the not-edit-mode check.
            Dim checks As New ExcelEngineCheckList(False, False) With {
                .CheckForActiveWb = True,
                .CheckForNotEditMode = True
            }

            ' The label joins the unit's distant path and the item name with a backslash. For
            ' example, path Finance\Q3 and name Budget give "Insert Finance\Q3\Budget".
            Return New EngineActionCommand(
                Sub()
                    CloseContextMenu()

                    Dim inserter = New SheetsInserter(CachedItem)
                    inserter.Insert()
                End Sub,
                $"Insert {CachedItem.CachedStorageUnit.DistantPath}\{CachedItem.StoredItem.Name}",
                checks,
                True
            )
        End Get
    End Property

    Public Sub New(item As ICache(Of IStoredSheetDeck), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        MyBase.New(item, attachedPopupWindowDisplayer)

        CachedItem = item
    End Sub

    Public Overrides Function CreateDropZone() As RectangleDropOverlay
        Dim zone As New RectangleDropOverlay
        ' The overlay is attached to whichever workbook is active at the moment the zone is
        ' created.
        zone.Show(Engine.Excel.Application.ActiveWorkbook)

        Return zone
    End Function

    Public Overrides Function CreateEditor() As IStorageUnitEditor
        Dim unit = CachedItem.CachedStorageUnit
        ' The editor receives the name without its extension and the parent folder, with the third
        ' argument fixed to False.
        Return New SheetDeckEditor(unit.NameWithoutExtension, unit.ParentFolderPath, False)
    End Function
End Class
End Namespace
