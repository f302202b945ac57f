' Describes a Boolean TOC option that also reports whether it is available.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Public Interface IUserTocOptionViewModel
    Inherits ITocOptionViewModel(Of Boolean)

    ReadOnly Property IsAvailable As Boolean

End Interface
End Namespace
