Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Leads the user to the footers tab of the presentation options when footers cannot be
    ''' written.
    ''' </summary>
    Public Class FooterRepairHelper
        Private ReadOnly _toasterDisplayer As IToasterDisplayer

        Public Sub New(toasterDisplayer As IToasterDisplayer)
            _toasterDisplayer = toasterDisplayer
        End Sub

        ''' <summary>
        ''' A toaster telling why, whose button opens the footers tab.
        ''' </summary>
        Public Sub DisplayFooterRepairToaster(userMessage As String)
            _toasterDisplayer.Display(New ToasterWithButtonViewModel(Messages.PowerPoint.Toc.Footers.FooterError, userMessage,
                                                                     Messages.PowerPoint.Toc.Footers.Repair, AddressOf ShowPresentationOptionsFootersTab))
        End Sub

        Public Shared Sub ShowPresentationOptionsFootersTab()
            Engine.PowerPoint.OpenPresentationOptionsPane(Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Title)
        End Sub
    End Class
End Namespace
