' Base menu item contract: label, tooltip, icon key and enabled state, all read-only.
Namespace PowerPoint.Templates.UI.MenuItemViewModels
    Public Interface IMenuItemViewModel
        ReadOnly Property Label() As String
        ReadOnly Property Tooltip() As String
        ReadOnly Property IconKey() As String
        ReadOnly Property IsEnabled() As Boolean

    End Interface
End Namespace
