' Undoes a paste.
Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
    Public Interface IUndoPasteStrategy
        Sub UndoPaste()
    End Interface
End Namespace
