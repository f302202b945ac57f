' Footer tab of the presentation options window, wrapping a FooterOptionsBlockViewModel and
' supplying the tab's localized header and icon key. When the view's loaded command runs, it
' raises Selected and then refreshes the footer block, so the block shows the presentation's
' current footer state each time the tab loads.
Option Explicit On
Option Strict On

Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
    Class FootersTabViewModel
        Implements IPresentationOptionsTabViewModel

        Public Property FooterOptionsBlockViewModel As FooterOptionsBlockViewModel

        ''' <summary>
        ''' Selected is raised before the block refreshes. FooterOptionsBlockViewModel is set in the
        ''' constructor, so it exists before the view can invoke this command.
        ''' </summary>
        Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(Sub(parameter)
                                                                                     RaiseEvent Selected()
                                                                                     FooterOptionsBlockViewModel.Refresh()
                                                                                 End Sub, True)

        Public ReadOnly Property Header As String Implements IPresentationOptionsTabViewModel.Header
            Get
                Return [Language].Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Title
            End Get
        End Property

        Public ReadOnly Property IconKey As String Implements IPresentationOptionsTabViewModel.IconKey
            Get
                ' A fixed key string exposed through the tab interface, alongside Header.
                Return "FooterIconViewbox"
            End Get
        End Property

        Public Event Selected()

        Public Sub New(footerOptionsBlockViewModel As FooterOptionsBlockViewModel)
            Me.FooterOptionsBlockViewModel = footerOptionsBlockViewModel
        End Sub

    End Class

End Namespace
