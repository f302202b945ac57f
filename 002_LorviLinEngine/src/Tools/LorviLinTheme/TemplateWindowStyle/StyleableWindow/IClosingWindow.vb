Namespace Tools.LorviLinTheme.TemplateWindowStyle.StyleableWindow
    ''' <summary>
    ''' A window's view model that closes the window itself, for WindowCloseCommand.
    ''' </summary>
    Public Interface IClosingWindow
        Sub Close()
    End Interface
End Namespace
