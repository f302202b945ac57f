' Hosts the linked-shape action menu. Show sets the window's owner and installs a global mouse
' hook. From then on, a click or wheel event outside both the window and its dropdown closes the
' dropdown, and so does any middle-button press. Every event is passed on. The hook is released
' when the window closes.
Imports System
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.ContextualMenu.ExcelLinkManagementContextualMenu
    Public Class ExcelLinkActionsContextualMenuWindow
        ''' <summary>
        ''' Each window owns its own hook, created with the window and released in OnClose.
        ''' </summary>
        Private ReadOnly _mouseHook As New MouseHook

        Friend Sub New(viewModel As ExcelLinkActionsContextualMenuViewModel)
            InitializeComponent()

            DataContext = viewModel
        End Sub

        ''' <summary>
        ''' Because this shadows Show instead of overriding it, calling Show through a Window-typed
        ''' reference skips the owner and the hook.
        ''' </summary>
        Public Shadows Sub Show()
            Me.SetOwner(Engine.Instance.GetMainWindowHandle())

            _mouseHook.Hook(AddressOf OnMouseEvent)

            MyBase.Show()
        End Sub

        ''' <summary>
        ''' AndAlso binds tighter than OrElse, so the test reads as "pointer over neither the window
        ''' nor the dropdown" or "middle-button press". A middle press closes the dropdown even over
        ''' the menu.
        ''' </summary>
        Private Function OnMouseEvent(mouseEvent As MouseEvent) As IMouseHook.EventActions
            Select Case mouseEvent.Type
                Case MouseInputNotifications.WM_NCLBUTTONDOWN,
                     MouseInputNotifications.WM_LBUTTONDOWN,
                     MouseInputNotifications.WM_RBUTTONDOWN,
                     MouseInputNotifications.WM_MBUTTONDOWN,
                     MouseInputNotifications.WM_MOUSEWHEEL,
                     MouseInputNotifications.WM_XBUTTONDOWN,
                     MouseInputNotifications.WM_MOUSEHWHEEL

                    If Not IsMouseOver AndAlso Not Dropdown.IsMouseOver OrElse
                       mouseEvent.Type = MouseInputNotifications.WM_MBUTTONDOWN Then

                        CType(DataContext, ExcelLinkActionsContextualMenuViewModel).DropDownIsOpen = False
                    End If
            End Select
            Return IMouseHook.EventActions.ContinuePropagation
        End Function

        Private Sub OnClose(sender As Object, e As EventArgs) Handles Me.Closed
            _mouseHook.UnHook()
        End Sub
    End Class
End Namespace
