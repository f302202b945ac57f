' Runs a WPF settings tab that lists the application's shortcuts and lets the user rebind them.
' The user selects a row, presses a key in the text box to capture a key and modifier, then
' assigns, unassigns or resets. The key handler stores the capture in _newKey and _newModifier,
' and BtnAssign_Click reads them. After every change, the working ShortCuts object is written back
' to the repository and RefreshDisplay rebuilds the sorted list. The global shortcut hook is
' switched off while the text box has focus and switched back on when it loses focus or the tab is
' hidden.
Option Explicit On
Option Strict On
Option Infer On

Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.MouseAndKeyboard
Imports LorviLin.Engine.Tools.ShortCuts

Namespace Settings.Views

	''' <summary>
	''' Interaction logic for ShortCutsTab.xaml
	''' </summary>
	<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
	Public Class ShortCutsTab

		''' <summary>
		''' Numpad digit keys, which the capture rejects with a not-supported message when no
		''' modifier is set.
		''' </summary>
		Private ReadOnly _numpadNumericalKeys As System.Windows.Input.Key() = {System.Windows.Input.Key.NumPad0, System.Windows.Input.Key.NumPad1, System.Windows.Input.Key.NumPad2, System.Windows.Input.Key.NumPad3, System.Windows.Input.Key.NumPad4, System.Windows.Input.Key.NumPad5, System.Windows.Input.Key.NumPad6, System.Windows.Input.Key.NumPad7, System.Windows.Input.Key.NumPad8, System.Windows.Input.Key.NumPad9}

		Private ReadOnly _shortCuts As ShortCuts

		''' <summary>
		''' Sort key used by RefreshDisplay; it starts with the key text, so the first display is
		''' ordered by key, and Sort replaces it when a column header is clicked.
		''' </summary>
		Private _orderBy As Func(Of ShortCutItem, Object) = Function(s As ShortCutItem) s.KeyString

		''' <summary>
		''' Stays Nothing until a key press passes every check in TxtBxKey_KeyDown, so Assign does
		''' nothing before a valid capture.
		''' </summary>
		Private _newKey As String
		Private _newModifier As Modifier
		''' <summary>
		''' Sort compares this with the clicked header's name to decide whether to flip the
		''' direction or start ascending.
		''' </summary>
		Private _sortedColumnName As String = String.Empty
		Private _isSortedInAscendingOrder As Boolean

#Region "Properties"

		''' <summary>
		''' Resolved from the Ninject kernel on each access rather than stored in a field.
		''' </summary>
		Private ReadOnly Property ShortCutsRepository As ShortCutsRepository
			Get
				Return NinjectHelpers.NinjectKernel.[Get](Of ShortCutsRepository)()
			End Get
		End Property

		Private ReadOnly Property ShortCutsHook As ShortCutsHook
			Get
				Return NinjectHelpers.NinjectKernel.[Get](Of ShortCutsHook)()
			End Get
		End Property

#End Region

		''' <summary>
		''' Class constructor
		''' </summary>
		Public Sub New()

			' InitializeComponent runs under the LorviLin UI culture so the XAML loads localized
			' resources in the application language, then the thread's own culture is restored.
			Dim currentCulture = Thread.CurrentThread.CurrentUICulture
			Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture

			InitializeComponent()

			Thread.CurrentThread.CurrentUICulture = currentCulture

			' Working set that every handler mutates and then assigns back to
			' CurrentApplicationShortCuts.
			_shortCuts = ShortCutsRepository.CurrentApplicationShortCuts

		End Sub

		Private Sub ShortCutsControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
			RefreshDisplay()
		End Sub

		Private Sub BtnAssign_Click(sender As Object, e As System.Windows.RoutedEventArgs)
			Try
				If String.IsNullOrEmpty(TxtBxKey.Text) OrElse _newKey Is Nothing Then Exit Sub
				Dim itemToModify As ShortCutItem = DirectCast(ShortCutListView.SelectedValue, ShortCutItem)
				' Changes the item only when the captured key or modifier differs from its current
				' set combination, which skips a needless repository write and refresh.
				If Not (itemToModify.IsSet AndAlso itemToModify.KeyString = _newKey AndAlso itemToModify.Modifier.Value = _newModifier) Then
					_shortCuts.ChangeAssign(itemToModify, _newKey, _newModifier)
					ShortCutsRepository.CurrentApplicationShortCuts = _shortCuts
					RefreshDisplay()
				End If
			Catch ex As Exception
				' Failures are logged with the class and handler name and shown in a message box;
				' the other handlers follow the same pattern.
				Log.[Error](String.Format("{0} {1}", NameOf(ShortCutsTab), NameOf(BtnAssign_Click)), ex)
				UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
			End Try
		End Sub

		Private Sub BtnUnassign_Click(sender As Object, e As System.Windows.RoutedEventArgs)
			Try
				If ShortCutListView.SelectedValue IsNot Nothing Then
					_shortCuts.Unassign(DirectCast(ShortCutListView.SelectedValue, ShortCutItem))
					ShortCutsRepository.CurrentApplicationShortCuts = _shortCuts
					RefreshDisplay()
				End If
			Catch ex As Exception
				Log.[Error](String.Format("{0} {1}", NameOf(ShortCutsTab), NameOf(BtnUnassign_Click)), ex)
				UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
			End Try
		End Sub

		Private Sub BtnReset_Click(sender As Object, e As System.Windows.RoutedEventArgs)
			Try
				_shortCuts.Reset()
				ShortCutsRepository.CurrentApplicationShortCuts = _shortCuts
				RefreshDisplay()
			Catch ex As Exception
				Log.[Error](String.Format("{0} {1}", NameOf(ShortCutsTab), NameOf(BtnReset_Click)), ex)
				UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
			End Try
		End Sub

		Private Sub RefreshTextBox(sender As Object, e As SelectionChangedEventArgs) _
			Handles ShortCutListView.SelectionChanged

			' Selecting a row shows its current combination and moves focus to the text box, so
			' the next key press is captured for that row.
			TxtBxKey.FontStyle = FontStyles.Normal
			If ShortCutListView.SelectedItem IsNot Nothing Then
				TxtBxKey.Text = DirectCast(ShortCutListView.SelectedItem, ShortCutItem).KeyWithModifiers
				TxtBxKey.Focus()
			Else
				TxtBxKey.Text = ""
			End If

		End Sub

		Private Sub TxtBxKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)

			Select Case e.Key
				' Tab returns without setting Handled, so normal focus navigation still works; Up
				' and Down move the selection while keeping focus here.
				Case System.Windows.Input.Key.Tab
					Return
				Case System.Windows.Input.Key.Down
					SelectNextShortcut()
					TxtBxKey.Focus()
				Case System.Windows.Input.Key.Up
					SelectPreviousShortcut()
					TxtBxKey.Focus()
				Case Else
					' With no row selected there is nothing to bind, so a prompt is shown in
					' italics instead.
					If ShortCutListView.SelectedItem Is Nothing Then
						TxtBxKey.Text = Messages.Instance.Common.Shortcuts.SelectKey
						TxtBxKey.FontStyle = FontStyles.Italic
						e.Handled = True
						Return
					End If

					' Left Alt held gives the Alt modifier; otherwise Shift.
					_newModifier = If(Keyboard.IsKeyDown(System.Windows.Input.Key.LeftAlt), Modifier.Alt, Modifier.Shift)

					If _newModifier = Modifier.None AndAlso _numpadNumericalKeys.Contains(e.Key) Then

						TxtBxKey.Text = Messages.Instance.Common.Shortcuts.NotSupportedByWindows
						TxtBxKey.FontStyle = FontStyles.Italic

						e.Handled = True
						Return
					End If

					Dim keyStringShiftUp As String = ShortcutKeyText.GetKeyString(e.Key, ForcedKeyState.None)
					' Nothing means the key has no shortcut text, so the press is swallowed and
					' ignored.
					If keyStringShiftUp Is Nothing Then
						e.Handled = True
						Return
					End If

					' No need to check if the key already exists with modifiers : the combination is already unique
					If ShortcutWithSameKeyAlreadyExists(keyStringShiftUp) Then
						e.Handled = True
						Return
					End If

					' The key text is also checked under the opposite Shift state (released if
					' Shift is held, pressed otherwise), so a key cannot clash with another
					' shortcut through its other shifted form.
					Dim oppositeShiftState = If(KeyboardKeyState.IsShiftDown, ForcedKeyState.Up, ForcedKeyState.Down)

					Dim keyStringShiftDown As String = ShortcutKeyText.GetKeyString(e.Key, oppositeShiftState)
					If ShortcutWithSameKeyAlreadyExists(keyStringShiftDown) Then
						e.Handled = True
						Return
					End If

					TxtBxKey.FontStyle = FontStyles.Normal
					' Shows the full combination but stores only the base key text for Assign.
					TxtBxKey.Text = ShortcutKeyText.GetKeyAndModifiersString(keyStringShiftUp, _newModifier)
					_newKey = keyStringShiftUp

			End Select

			' Marks every remaining press as handled, so keys are never typed into the text box.
			e.Handled = True

		End Sub

		''' <summary>
		''' Looks for a different set item (other ID) with the same key text and the current
		''' _newModifier; a hit writes an "already used by" message with that item's name and
		''' returns True. Excluding the selected item lets a row keep its own key.
		''' </summary>
		Private Function ShortcutWithSameKeyAlreadyExists(keyString As String) As Boolean

			Dim selectedItem As ShortCutItem = DirectCast(ShortCutListView.SelectedValue, ShortCutItem)

			Dim shc As ShortCutItem = _shortCuts.ShortCutsList.FirstOrDefault(
					Function(item) item.IsSet _
									AndAlso item.KeyString = keyString _
									AndAlso item.Modifier.Value = _newModifier _
									AndAlso Not item.ID = selectedItem.ID)

			If shc IsNot Nothing Then

				TxtBxKey.Text = Messages.Instance.Common.Shortcuts.AlreadyUsedBy & shc.Name
				TxtBxKey.FontStyle = FontStyles.Italic

				Return True
			Else
				Return False
			End If

		End Function

		Private Sub SelectNextShortcut()
			Dim currentIndex As Integer = ShortCutListView.SelectedIndex

			' Wraps around: from the last index to 0, and from no selection (-1) to 0.
			ShortCutListView.SelectedIndex = If(currentIndex >= ShortCutListView.Items.Count - 1, 0, currentIndex + 1)
		End Sub

		Private Sub SelectPreviousShortcut()
			Dim currentIndex As Integer = ShortCutListView.SelectedIndex

			' From index 0 or no selection it jumps to the last row; on an empty list this sets
			' -1.
			ShortCutListView.SelectedIndex = If(currentIndex <= 0, ShortCutListView.Items.Count - 1, currentIndex - 1)
		End Sub

		Private Sub CheckBox_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
			Try
				ShortCutsRepository.CurrentApplicationShortCuts = _shortCuts

			Catch ex As Exception
				Log.[Error](String.Format("{0} {1}", NameOf(ShortCutsTab), NameOf(CheckBox_Checked)), ex)
				UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
			End Try
		End Sub

		Private Sub TxtBxKey_PreviewGotKeyboardFocus() _
			Handles TxtBxKey.PreviewGotKeyboardFocus

			' Stops the global hook so captured presses do not fire existing shortcuts while the
			' user is choosing a key.
			ShortCutsHook.Active = False
		End Sub

		Private Sub TxtBxKey_PreviewLostKeyboardFocus() _
			Handles TxtBxKey.PreviewLostKeyboardFocus

			ShortCutsHook.Active = True
		End Sub

		Private Sub LicensingForm_IsVisibleChanged() Handles MyBase.IsVisibleChanged
			' Turns the hook back on when the tab is hidden, but only once the constructor has set
			' _shortCuts.
			If Not IsVisible AndAlso _shortCuts IsNot Nothing Then

				ShortCutsHook.Active = True

			End If
		End Sub

		Private Sub ShortCutListView_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) _
			Handles ShortCutListView.KeyDown

			' Converts the WPF key to a Win32 virtual-key code; the listed codes move focus to the
			' text box or step the selection, and they are marked handled.
			Select Case KeyInterop.VirtualKeyFromKey(e.Key)

				Case 6
					TxtBxKey.Focus()
					e.Handled = True

				Case 26
					SelectNextShortcut()
					e.Handled = True

				Case 24
					SelectPreviousShortcut()
					e.Handled = True

			End Select

		End Sub

		Private Sub Sort(sender As Object, e As System.Windows.RoutedEventArgs)

			Dim gvCh As GridViewColumnHeader = DirectCast(sender, GridViewColumnHeader)

			' Clicking the same header again flips the direction; a different header starts
			' ascending.
			If _sortedColumnName = gvCh.Name Then
				_isSortedInAscendingOrder = Not _isSortedInAscendingOrder
			Else
				_isSortedInAscendingOrder = True
			End If

			_sortedColumnName = gvCh.Name

			Select Case gvCh.Name

				Case NameOf(NameColumn)
					_orderBy = Function(s As ShortCutItem) s.Name

				Case NameOf([Active])
					_orderBy = Function(s As ShortCutItem) s.[Active]

				Case NameOf(Key)
					_orderBy = Function(s As ShortCutItem) s.KeyString

				Case NameOf([Description])
					_orderBy = Function(s As ShortCutItem) [s].[Description]

				Case Else
					' A header whose name matches none of the columns throws, which leaves the
					' current order unchanged.
					Throw New InvalidEnumArgumentException(NameOf(Name))

			End Select

			RefreshDisplay()

		End Sub

		Private Sub RefreshDisplay()

			' The null-conditionals leave ItemsSource as Nothing, shown as an empty list, if the
			' shortcuts or their list is missing; the ascending flag is passed negated to the
			' OrderBy extension.
			ShortCutListView.ItemsSource = _shortCuts?.ShortCutsList?.OrderBy(_orderBy, Not _isSortedInAscendingOrder)

		End Sub


	End Class

End Namespace
