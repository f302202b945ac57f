' Shared base for user-level Boolean TOC options: it hands the update command and the controller's
' TOC options to TocOptionViewModelBase, keeps the controller for subclasses, and makes each
' subclass report IsAvailable.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Friend MustInherit Class UserTocOptionViewModelBase
    Inherits TocOptionViewModelBase(Of Boolean)
    Implements IUserTocOptionViewModel

    Protected ReadOnly TocController As TocController

    Public MustOverride ReadOnly Property IsAvailable As Boolean Implements IUserTocOptionViewModel.IsAvailable

    Protected Sub New(valueUpdateCommand As IValueUpdateCommand(Of Boolean), tocController As TocController)
        MyBase.New(valueUpdateCommand, tocController.Toc.tocOptions)

        Me.TocController = tocController
    End Sub
End Class
End Namespace
