' Supplies the Library panel with a workbook item's behaviour: the tracked action types for
' rename, delete and edit, the checks run before editing, an insert command, a drop overlay and an
' editor. The cached item passed to the constructor is stored once and is then read by the insert
' path, the command label and the editor. Together these let a stored workbook be inserted,
' dropped or reopened for editing from the panel.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.ExcelPublisher.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
	''' <summary>
	''' Class representing the view model of an excel workbook item in the Library panel.
	''' </summary>
	Friend Class ExcelWorkbookItemViewModel
		Inherits DeckItemViewModel

		#Region "Properties"

		Protected Overrides ReadOnly Property TypeName As String = "workbook"

		Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameWorkbook

		Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteWorkbook

		Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.LibEditWorkbook

		''' <summary>
		''' Editing requires an active workbook but turns off the work-group and protected-sheet
		''' checks.
		''' </summary>
		Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New ExcelEngineCheckList(True, False) With {
			.CheckForNotWkGroup = False,
			.CheckForProtectedSheet = False,
			.CheckForActiveWb = True
		}

		''' <summary>
		''' Edit and delete commands for workbooks run with alerts turned off.
		''' </summary>
		Protected Overrides ReadOnly Property EditDeleteCommandOptions As LibraryActionOptions = New LibraryActionOptions With {
			.DisplayAlerts = False
		}

		''' <summary>
		''' Set only in the constructor through its backing field _CachedItem, which the insert
		''' command reads directly.
		''' </summary>
		Private ReadOnly Property CachedItem As ICache(Of IStoredWorkbook)

		#End Region

		#Region "Command Properties"

		''' <summary>
		''' A new command is built on every read, so its label follows the cached item's current
		''' path and name; a distant path Team and a name Q1 give the label Insert Team\Q1.
		''' </summary>
		Public Overrides ReadOnly Property InsertCommand As ICommand
			Get
				Return New EngineActionCommand(
					Sub()
						' The context menu closes first, then the inserter works from the same
						' cached item the constructor stored.
						CloseContextMenu()
						Dim workbookInserter = New WorkbooksInserter(_CachedItem)
						workbookInserter.Insert()
					End Sub,
					$"Insert {_CachedItem.CachedStorageUnit.DistantPath}\{_CachedItem.StoredItem.Name}",
					Nothing,
					True)
			End Get
		End Property

		#End Region

		#Region "Constructors"

		Public Sub New(item As ICache(Of IStoredWorkbook), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
			MyBase.New(item, attachedPopupWindowDisplayer)
			_CachedItem = item
		End Sub

		#End Region

		#Region "Overrides"

		Public Overrides Function CreateDropZone() As RectangleDropOverlay
			Dim dropOverlay = New RectangleDropOverlay()
			' The overlay covers whichever workbook is active at the moment of the call and is
			' handed back to the caller still showing.
			dropOverlay.Show(Engine.Excel.Application.ActiveWorkbook)
			Return dropOverlay
		End Function

		''' <inheritdoc/>
		Public Overrides Function CreateEditor() As IStorageUnitEditor
			' The editor targets the cached file's own parent folder and its name without the
			' extension.
			Dim cachedStorageUnit = CachedItem.CachedStorageUnit
			Return New WorkbookEditor(cachedStorageUnit.NameWithoutExtension, cachedStorageUnit.ParentFolderPath)
		End Function

		#End Region

	End Class

End Namespace
