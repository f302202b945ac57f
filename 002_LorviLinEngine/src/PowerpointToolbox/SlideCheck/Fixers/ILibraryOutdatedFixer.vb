' A fixer that also exposes an image source string, used for outdated library content.
Namespace PowerpointToolbox.SlideCheck.Fixers
Public Interface ILibraryOutdatedFixer
    Inherits IFixer

    ReadOnly Property ImageSource As String
End Interface

End Namespace
