' Gives a stored Word text range its Library panel behaviour: tracked rename, delete and edit
' actions, a check that the selection is a non-empty range before editing, and a protection check
' before inserting. The insert command, the drop overlay and the editor all work from the cached
' range stored by the constructor. The overlay targets the active document, and the editor
' receives the stored file's folder and extensionless name.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.WordPublisher.Range
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
	''' <summary>
	''' Class representing the view model of a word range item in the Library panel.
	''' </summary>
	Friend Class WordRangeItemViewModel
		Inherits ItemViewModel

		#Region "Properties"

		Protected Overrides ReadOnly Property TypeName As String = "text"

		Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameRange

		Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteRange

		Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.LibEditRange

		''' <summary>
		''' Editing is allowed only when the current selection is a range that is not empty.
		''' </summary>
		Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New WordEngineCheckList(True) With {
			.CheckThatSelectionIsRangeAndNotEmpty = True
			}

		Private ReadOnly Property CachedItem As ICache(Of IStoredRange)

		#End Region

		#Region "Command Properties"

		''' <summary>
		''' Each read builds a fresh command and a fresh check list, so no check state carries over
		''' between uses.
		''' </summary>
		Public Overrides ReadOnly Property InsertCommand As ICommand
			Get
				' Insertion is gated on the protection check, which the document and workbook
				' items do not pass to their commands.
				Dim insertCheckList = New WordEngineCheckList(True) With {
					.CheckForProtection = True
				}

				Return New EngineActionCommand(
					Sub()
						' The context menu closes before the range inserter runs on the stored
						' cached range.
						CloseContextMenu()
						Dim rangeInserter = New RangesInserter(CachedItem)
						rangeInserter.Insert()
					End Sub,
					$"Insert {_CachedItem.CachedStorageUnit.DistantPath}\{_CachedItem.StoredItem.Name}",
					insertCheckList)
			End Get
		End Property

		#End Region

		#Region "Constructors"

		Public Sub New(item As ICache(Of IStoredRange), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
			MyBase.New(item, attachedPopupWindowDisplayer)
			_CachedItem = item
		End Sub

		#End Region

		#Region "Overrides"

		Public Overrides Function CreateDropZone() As RectangleDropOverlay
			Dim dropOverlay = New RectangleDropOverlay()
			' The overlay is placed over the document that is active when this is called.
			dropOverlay.Show(Engine.Word.Application.ActiveDocument)
			Return dropOverlay
		End Function

		''' <inheritdoc/>
		Public Overrides Function CreateEditor() As IStorageUnitEditor
			' The editor uses the cached file's extensionless name and parent folder path.
			Dim cachedStorageUnit = CachedItem.CachedStorageUnit
			Return New RangeEditor(cachedStorageUnit.NameWithoutExtension, cachedStorageUnit.ParentFolderPath)
		End Function

		#End Region

	End Class

End Namespace
