' Tells whether the clipboard content can be pasted as text.
Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
    Public Interface IClipboardWrapper
        Function ClipboardCanBePastedAsText() As Boolean
    End Interface
End Namespace
