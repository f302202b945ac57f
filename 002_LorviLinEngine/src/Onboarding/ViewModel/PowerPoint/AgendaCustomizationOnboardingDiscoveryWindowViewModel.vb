Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Namespace Onboarding.ViewModel.PowerPoint

    ''' <summary>
    ''' The AgendaCustomizationOnboardingDiscoveryWindowViewModel class is a view model that guides users through the process of customizing their agenda.
    ''' It inherits from the <see cref="OnboardingViewModelBase"/> class and implements the <see cref="IInAppMessageWithButtonViewModel"/> interface, providing
    ''' a title, subtitle, and an element to highlight in the UI, along with a button that opens the presentation options pane.
    '''
    ''' </summary>
    ''' <seealso cref="OnboardingViewModelBase"/>
    ''' <seealso cref="IInAppMessageWithButtonViewModel"/>
    ''' <seealso cref="IHighlightableElement"/>
    ''' <seealso cref="Tools.WindowsAPI.Accessibility.RibbonElement"/>
    ''' <seealso cref="ActionCommand"/>
    Public Class AgendaCustomizationOnboardingDiscoveryWindowViewModel
        Inherits OnboardingViewModelBase
        Implements IInAppMessageWithButtonViewModel

        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Title
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Text
        ''' <summary>
        ''' This is the same button tag as the footnote customization tip, but in the "TocGroup"
        ''' group, so each tip targets the button in its own ribbon group.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = CType(RibbonElement.FromResourceIds("PresentationOptionsButton", "TocGroup", System.Windows.Forms.AccessibleRole.PushButton), IHighlightableElement)
        ''' <summary>
        ''' Built once at construction and bound to this instance's OpenPresentationOptionsPane.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf OpenPresentationOptionsPane, True, "Agenda Customization Onboarding - Open Presentation Options Pane") Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Global.LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.GoToOptions Implements IInAppMessageWithButtonViewModel.ButtonText

        Private Sub OpenPresentationOptionsPane()
            ' Nothing names no tab, unlike the footnote tip, which passes the tab title. The tip
            ' closes only after the pane call returns; if the call throws, the tip stays open.
            Engine.PowerPoint.OpenPresentationOptionsPane(Nothing)
            CloseCommand.Execute(Nothing)
        End Sub

    End Class
End Namespace
