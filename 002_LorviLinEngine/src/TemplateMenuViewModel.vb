' Keeps menu item view models in insertion order. It turns a processed command from any leaf item
' added through AddMenuItemAndListen into one ChangesMadeToTemplate event, so a listener hears
' about template changes without subscribing to each item.
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.PowerPoint.Templates.UI.MenuItemViewModels

Public Class TemplateMenuViewModel

    Public Delegate Sub ChangesMadeToTemplateEventHandler()

    Public Event ChangesMadeToTemplate As ChangesMadeToTemplateEventHandler
    Public ReadOnly Property MenuItemViewModels As New List(Of IMenuItemViewModel)

    Public Sub AddMenuItemAndListen(ByVal menuItemViewModel As ILeafMenuItemViewModel)
        AddMenuItem(menuItemViewModel)
        AddHandler menuItemViewModel.CommandProcessed, Sub()
                                                           RaiseEvent ChangesMadeToTemplate()
                                                       End Sub
    End Sub

    ''' <summary>
    ''' Items added here are listed but never listened to.
    ''' </summary>
    Public Sub AddMenuItem(ByVal menuItemViewModel As IMenuItemViewModel)

        MenuItemViewModels.Add(menuItemViewModel)

    End Sub

End Class
