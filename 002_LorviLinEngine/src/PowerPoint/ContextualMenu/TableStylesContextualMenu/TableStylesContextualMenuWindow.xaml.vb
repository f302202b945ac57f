' Hosts the table style popup. It takes its view model as DataContext, keeps the mouse hook it was
' given, and releases that hook when the window closes.
Imports System
Imports System.ServiceModel.Configuration
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
    Partial Public Class TableStylesContextualMenuWindow
        Private ReadOnly _mouseHook As IMouseHook

        ''' <summary>
        ''' The hook is injected, and from here on the window releases it when it closes.
        ''' </summary>
        Friend Sub New(viewModel As TableStylesContextualMenuViewModel, mouseHook As MouseHook)
            _mouseHook = mouseHook
            ' The handler is attached in the constructor, so UnHook runs whenever this window
            ' closes.
            AddHandler Closed, AddressOf OnClose
            InitializeComponent()

            Me.DataContext = viewModel
        End Sub

        Private Sub OnClose(ByVal sender As Object, ByVal e As EventArgs)
            _mouseHook.UnHook()
        End Sub

    End Class
End Namespace
