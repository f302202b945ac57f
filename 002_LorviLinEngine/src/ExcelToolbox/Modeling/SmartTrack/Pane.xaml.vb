' Hosts the SmartTrack tree pane: it binds to a PaneViewModel, gives the view model a callback
' that reads the tree's selected node, and scrolls the formula box when the view model raises
' BringHighlightRunIntoView. Keyboard and mouse handlers move focus between the pane, its host
' form and the Excel sheet. The pane's XAML is loaded under LangManager.LorviLinUICulture so that
' localized resources resolve in that culture, and then the thread's own culture is put back.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.Tools.Extensions


Namespace ExcelToolbox.Modeling.SmartTrack
	Public Class Pane : Implements INotifyPropertyChanged

		Private ReadOnly _paneViewModel As PaneViewModel
		Public ReadOnly Property Title As String
		Public Sub New(paneViewModel As PaneViewModel, title As String)

			' Cette chaîne d'appel est requise par le concepteur.
			_paneViewModel = paneViewModel
			' The view model calls this delegate to read the current tree selection without
			' holding a reference to the TreeView.
			_paneViewModel.GetSelectedItemOrNothing = AddressOf GetSelectedItemOrNothing
			AddHandler _paneViewModel.BringHighlightRunIntoView, Sub() BringHighlightRunIntoView()

			Me.Title = title
			Try
				Dim initialCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
				' The culture is swapped only for the duration of InitializeComponent, so any
				' resources looked up while the XAML loads use the add-in's UI language.
				System.Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
				InitializeComponent()
				System.Threading.Thread.CurrentThread.CurrentUICulture = initialCulture
				' Ajoutez toute initialisation après l'appel InitializeComponent().
				DataContext = _paneViewModel
			Catch ex As Exception
				Throw New Exception("Failed to initialize the form.", ex)
			End Try
		End Sub

		Public Sub LoadTree(auditLastCell As Boolean)
			_paneViewModel.LoadTree(auditLastCell)
		End Sub
		Public Sub VisibilityChanged(visible As Boolean)
			If visible = False Then
				' Worksheet visibility is restored only when the pane is hidden; showing the pane
				' changes nothing here.
				PaneViewModel.SheetVisibilitySwitcher.RestoreWorsheetVisibility()
			End If
		End Sub

		Private Sub BringHighlightRunIntoView()
			If IsEqualSignOrEmpty(FormulaStart.Text) Then
				FormulaRichTextBox.ScrollToHorizontalOffset(0)
			Else
				' GetCharacterRect gives positions relative to the visible area, so the current
				' scroll offset is added below to get an absolute offset.
				Dim highlightStart = FormulaMiddle.ElementStart.GetCharacterRect(LogicalDirection.Forward).Left
				Dim highlightEnd = FormulaMiddle.ElementEnd.GetCharacterRect(LogicalDirection.Forward).Right
				Dim highlightSize = highlightEnd - highlightStart
				Dim currentOffset = FormulaRichTextBox.HorizontalOffset
				Dim currentOffsetCharacterIndex = highlightStart
				Dim actualWidth = FormulaRichTextBox.ActualWidth
				' This is the margin that centres the highlight. With a box 400 wide and a
				' highlight 100 wide it is 150, so the highlight starts 150 from the left edge.
				' When the highlight is wider than the box it is 0, and the highlight starts at
				' the left edge.
				Dim arrayMiddle = Math.Max(0, (actualWidth - highlightSize) / 2)
				FormulaRichTextBox.ScrollToHorizontalOffset(currentOffsetCharacterIndex + currentOffset - arrayMiddle)
			End If
		End Sub

		Private Shared Function IsEqualSignOrEmpty(text As String) As Boolean
			Return String.IsNullOrEmpty(text) OrElse text = "="
		End Function

		Public Event PropertyChanged As propertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private Sub Pane_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
			Select Case e.Key
				Case Key.Return
					SmartTrackHostForm.Close()
				Case Key.Escape
					FocusRootNode()
					SmartTrackHostForm.Close()
				Case Key.F2
					SendF2()
				Case Key.Space
					ExcelHelper.SetFocusToExcelSpreadsheet()
				Case Key.OemComma, Key.Oem2
					' Oem2 always opens help, while OemComma opens it only when Shift is the sole
					' modifier.
					If e.Key = Key.OemComma AndAlso e.KeyboardDevice.Modifiers <> ModifierKeys.Shift Then Return
					HelpButton_Click(Nothing, Nothing)
				Case Else
					' Unlisted keys return before e.Handled is set, so they still reach the tree.
					Return
			End Select
			e.Handled = True
		End Sub

		Private Shared Sub SendF2()
			ExcelHelper.SetFocusToExcelSpreadsheet()
			Dim selectedCell As Microsoft.Office.Interop.Excel.Range = Engine.Excel.Application.ActiveCell
			Dim row As Microsoft.Office.Interop.Excel.Range = selectedCell.Rows
			' A row top of 0 means the first row, where Up cannot move. Moving Down then Up
			' returns the selection to the same cell before F2 puts it into edit mode.
			If CInt(row.Top) = 0 Then
				SendKeys.Send("{ESC}{DOWN}{UP}{F2}")
			Else
				SendKeys.Send("{ESC}{UP}{DOWN}{F2}")
			End If
		End Sub

		Private Sub Pane_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
			Select Case e.Key()
				Case key.F5
					_paneViewModel.StartEngineAndRefreshTree()
					e.Handled = True
			End Select
		End Sub

		Private Shared Sub Pane_OnMouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
			' After any mouse click in the pane, focus goes back to the tree so the keyboard
			' handlers above keep working.
			SmartTrackHostForm.ForceTreeViewFocus()
		End Sub
		Private Function GetSelectedItemOrNothing() As NodeViewModel
			Try
				Return DirectCast(TreeView.SelectedItem, NodeViewModel)
			Catch
				Return Nothing
			End Try
		End Function

		Private Sub FocusRootNode()
			Try
				_paneViewModel.RootNodeViewModel.Focus()
			Catch
			End Try
		End Sub
		Private Sub SmartTrackTree_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles SmartTrackTree.KeyDown
			Select Case e.Key
				' Arrow keys are marked handled on the tree so they do not travel any further.
				Case key.Left, key.Right, key.Up, key.Down
					e.Handled = True
			End Select
		End Sub

		Private Sub HelpButton_Click(sender As Object, e As RoutedEventArgs)
			Dim helpWindow As New Help
			helpWindow.SaferShowDialogWithOwner()
		End Sub

	End Class
End Namespace
