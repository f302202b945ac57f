' A menu item that ends in a command and exposes a CommandProcessed event with no arguments.
Imports System.Windows.Input

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    Public Interface ILeafMenuItemViewModel
        Inherits IMenuItemViewModel
        ReadOnly Property Command() As ICommand

        Event CommandProcessed()
    End Interface
End Namespace
