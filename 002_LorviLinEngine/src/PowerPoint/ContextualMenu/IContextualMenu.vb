' Opens a contextual menu.
Namespace PowerPoint.ContextualMenu
    Public Interface IContextualMenu
        Sub Open()
    End Interface
End Namespace
