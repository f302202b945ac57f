' Table styles popup window that closes itself when the user clicks outside it. Show makes the
' PowerPoint main window its owner, installs a global mouse hook and then displays the window. The
' hook is removed when the window closes.
Imports System.Windows
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
Partial Public Class TableStylesContextualMenuWindow

	Friend Sub New(viewModel As TableStylesContextualMenuViewModel,
				   mouseHook As IMouseHook)
		_mouseHook = mouseHook
		InitializeComponent()
		DataContext = viewModel
	End Sub

	Public Shadows Sub Show()
		Me.SetOwner(Engine.Instance.GetMainWindowHandle())

		_mouseHook.Hook(AddressOf OnMouseEvent)

		MyBase.Show()
	End Sub

	Private Function OnMouseEvent(hookEvent As MouseEvent) As IMouseHook.EventActions
		Select Case hookEvent.Type
			Case MouseInputNotifications.WM_RBUTTONDOWN,
				 MouseInputNotifications.WM_LBUTTONDOWN,
				 MouseInputNotifications.WM_NCLBUTTONDOWN,
				 MouseInputNotifications.WM_MBUTTONDOWN,
				 MouseInputNotifications.WM_MOUSEWHEEL,
				 MouseInputNotifications.WM_XBUTTONDOWN,
				 MouseInputNotifications.WM_MOUSEHWHEEL
				' Closes on any button press or wheel turn outside both the window and its popup,
				' and on a middle-button press anywhere.
				If Not (IsMouseOver OrElse TableStylesPopup.IsMouseOver) OrElse
				   hookEvent.Type = MouseInputNotifications.WM_MBUTTONDOWN Then
					Close()
				End If
		End Select

		' Events always continue, so a click that closes the window still reaches its target.
		Return IMouseHook.EventActions.ContinuePropagation
	End Function

	Private Sub TableStylesPopupWindow_OnClosed(sender As Object, e As EventArgs)
		_mouseHook.UnHook()
	End Sub

End Class
End Namespace
