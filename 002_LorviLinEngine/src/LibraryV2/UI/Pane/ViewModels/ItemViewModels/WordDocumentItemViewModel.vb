' Describes how a stored Word document appears and acts in the Library panel: its tracked rename,
' delete and edit actions, an insert command that hands the cached document to an inserter, a drop
' overlay on the active document and an editor for the stored file. The constructor records the
' page count and the cached item, and every later member reads that cached item. Unlike the range
' item, no edit checks or insert check list are supplied here.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.WordPublisher.Document
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
	''' <summary>
	''' Class representing the view model of a word document item in the Library panel.
	''' </summary>
	Friend Class WordDocumentItemViewModel
		Inherits ItemViewModel

		#Region "Properties"

		''' <summary>
		''' Gets the number of pages contained in the document.
		''' </summary>
		Public ReadOnly Property PageCount As Integer

		Protected Overrides ReadOnly Property TypeName As String = "document"

		Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameDocument

		Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteDocument

		Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.LibEditDocument

		''' <summary>
		''' Edit and delete commands for documents run with alerts turned off.
		''' </summary>
		Protected Overrides ReadOnly Property EditDeleteCommandOptions As LibraryActionOptions = New LibraryActionOptions With {
			.DisplayAlerts = False
		}

		Private ReadOnly Property CachedItem As ICache(Of IStoredDocument)

		#End Region

		#Region "Command Properties"

		''' <summary>
		''' Rebuilt on each read so the label shows the current path and name; Nothing is passed
		''' where the range item passes a protection check list.
		''' </summary>
		Public Overrides ReadOnly Property InsertCommand As ICommand
			Get
				Return New EngineActionCommand(
					Sub()
						' The context menu is closed before the document inserter runs.
						CloseContextMenu()
						Dim documentInserter = New DocumentsInserter(CachedItem)
						documentInserter.Insert()
					End Sub,
					$"Insert {_CachedItem.CachedStorageUnit.DistantPath}\{_CachedItem.StoredItem.Name}",
					Nothing)
			End Get
		End Property

		#End Region

		#Region "Constructors"

		Public Sub New(item As ICache(Of IStoredDocument), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
			MyBase.New(item, attachedPopupWindowDisplayer)

			' The page count is an Integer copied once here, so later changes to the stored item
			' do not reach this property.
			PageCount = item.StoredItem.PagesCount
			_CachedItem = item

		End Sub

		#End Region

		#Region "Overrides"

		Public Overrides Function CreateDropZone() As RectangleDropOverlay
			Dim dropOverlay = New RectangleDropOverlay()
			' The overlay is shown on the document active at call time and returned to the caller.
			dropOverlay.Show(Engine.Word.Application.ActiveDocument)
			Return dropOverlay
		End Function

		''' <inheritdoc/>
		Public Overrides Function CreateEditor() As IStorageUnitEditor
			' The editor is pointed at the cached file's parent folder and its extensionless name,
			' so edits land beside the stored copy.
			Dim cachedStorageUnit = CachedItem.CachedStorageUnit
			Return New DocumentEditor(cachedStorageUnit.NameWithoutExtension, cachedStorageUnit.ParentFolderPath)
		End Function

		#End Region

	End Class

End Namespace
