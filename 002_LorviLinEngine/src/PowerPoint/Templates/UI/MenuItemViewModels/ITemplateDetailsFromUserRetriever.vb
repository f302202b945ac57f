' Gets template details from the user as a DoubleInputBoxesViewModel, given a title and an action
' button label; the old name and description are optional.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    Public Interface ITemplateDetailsFromUserRetriever
        Function GetFromUser(title As String, actionButtonLabel As String, Optional templateOldName As String = "", Optional templateOldDescription As String = "") As DoubleInputBoxesViewModel
    End Interface
End Namespace
