Imports System
Imports System.ServiceModel.Configuration
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
    ''' <summary>
    ''' The mouse hook is passed in; it is installed in Show and released when the window closes.
    ''' </summary>
    Public Class TableStylesContextualMenuWindow
        Private ReadOnly _mouseHook As MouseHook

        Friend Sub New(viewModel As TableStylesContextualMenuViewModel, mouseHook As MouseHook)
            _mouseHook = mouseHook
            ' Attached before anything else, so the hook is released however the window gets
            ' closed.
            AddHandler Closed, AddressOf OnClose
            InitializeComponent()

            Me.DataContext = viewModel
        End Sub

        Public Shadows Sub Show()
            Me.SetOwner(Instance.GetMainWindowHandle())
            _mouseHook.Hook(AddressOf OnMouseEvent)
            MyBase.Show()
        End Sub

        Private Function OnMouseEvent(mouseEvent As MouseEvent) As IMouseHook.EventActions
            Select Case mouseEvent.Type
                Case MouseInputNotifications.WM_NCLBUTTONDOWN,
                     MouseInputNotifications.WM_LBUTTONDOWN,
                     MouseInputNotifications.WM_RBUTTONDOWN,
                     MouseInputNotifications.WM_MBUTTONDOWN,
                     MouseInputNotifications.WM_MOUSEWHEEL,
                     MouseInputNotifications.WM_XBUTTONDOWN,
                     MouseInputNotifications.WM_MOUSEHWHEEL

                    ' AndAlso binds tighter than OrElse: input outside both the window and the
                    ' dropdown, or any middle-button press, collapses the panel.
                    If Not Me.IsMouseOver AndAlso Not Dropdown.IsMouseOver OrElse mouseEvent.Type = MouseInputNotifications.WM_MBUTTONDOWN Then
                        ' This only hides the styles panel; the window itself stays open.
                        CType(DataContext, TableStylesContextualMenuViewModel).Visible = False
                    End If
            End Select
            ' Events are always passed on, so PowerPoint still handles the click.
            Return IMouseHook.EventActions.ContinuePropagation
        End Function

        Private Sub OnClose(ByVal sender As Object, ByVal e As EventArgs)
            _mouseHook.UnHook()
        End Sub

    End Class
End Namespace
