Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.Views
    ''' <summary>
    ''' Non-modal window, above its PowerPoint window, in which the user picks the shape whose text
    ''' a footer or date shows.
    ''' </summary>
    Partial Public Class SelectFooterComponentWindow
        Inherits NonModalTopMostWpfWindowWithOwner

        Public Sub New(application As MsPowerPoint.Application, owner As MsPowerPoint.DocumentWindow, viewModel As SelectFooterComponentWindowViewModel)
            MyBase.New(application, owner)
            DataContext = viewModel
            InitializeComponent()
        End Sub
    End Class
End Namespace
