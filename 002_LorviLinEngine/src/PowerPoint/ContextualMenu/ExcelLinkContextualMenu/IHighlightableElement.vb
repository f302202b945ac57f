' Element that gives its bounds and signals when it disappears.
Imports System.Windows

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
    Public Interface IHighlightableElement
        Function GetBounds() As Rect

        Event Disappeared()
    End Interface
End Namespace
