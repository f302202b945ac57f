' A menu item that holds a list of child menu items rather than a command.
Namespace PowerPoint.Templates.UI.MenuItemViewModels
    Public Interface IInternalNodeMenuItemViewModel
        Inherits IMenuItemViewModel
        ReadOnly Property Items As List(Of IMenuItemViewModel)
    End Interface
End Namespace
