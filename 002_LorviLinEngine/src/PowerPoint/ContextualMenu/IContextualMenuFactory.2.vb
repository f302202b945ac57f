' Checks whether a contextual menu can be made for a selection, and creates that menu.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu
    Public Interface IContextualMenuFactory
        Function Create(selection As Selection) As IContextualMenu
        Function CanCreateContextualMenu(selection As Selection) As Boolean
    End Interface
End Namespace
