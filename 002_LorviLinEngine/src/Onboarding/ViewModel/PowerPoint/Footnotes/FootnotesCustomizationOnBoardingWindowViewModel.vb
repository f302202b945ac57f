Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Namespace Onboarding.ViewModel.PowerPoint.Footnotes

    ''' <summary>
    ''' The FootnotesCustomizationOnBoardingWindowViewModel class is a view model that guides users through the process of customizing footnotes in the PowerPoint presentation.
    ''' It inherits from the <see cref="OnboardingViewModelBase"/> class and implements the <see cref="IInAppMessageWithButtonViewModel"/> interface, providing
    ''' a title, subtitle, and an element to highlight in the UI, along with a button that opens the footnote tab
    ''' in the presentation options pane.
    ''' </summary>
    Public Class FootnotesCustomizationOnBoardingWindowViewModel
        Inherits OnboardingViewModelBase
        Implements IInAppMessageWithButtonViewModel

        ''' <summary>
        ''' The refresh tip uses the same group. Here the presentation options button is looked up
        ''' inside it.
        ''' </summary>
        Private Const RibbonGroupId As String = "TocGroupWithFootnotes"
        Private Const RibbonTag As String = "PresentationOptionsButton"

        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.Instance.Footnote.OnBoarding.Customize.Title
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.Instance.Footnote.OnBoarding.Customize.Description
        Public Overrides Property ElementToHighlight As IHighlightableElement = CType(RibbonElement.FromResourceIds(RibbonTag, RibbonGroupId, System.Windows.Forms.AccessibleRole.PushButton), IHighlightableElement)

        ''' <summary>
        ''' Unlike the tour tips, each read builds a new ActionCommand, so two reads return
        ''' different instances.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As System.Windows.Input.ICommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
            Get
                Return New ActionCommand(AddressOf OpenFootnoteTabInAgendaOptionsPane, True, "Agenda - Open Footnote Options Pane")
            End Get
        End Property

        ''' <summary>
        ''' Read on every access, so the text follows the current messages.
        ''' </summary>
        Public ReadOnly Property ButtonText As String Implements IInAppMessageWithButtonViewModel.ButtonText
            Get
                Return Global.LorviLin.Common.Language.Messages.Instance.Footnote.OnBoarding.Customize.Action
            End Get
        End Property

        Private Sub OpenFootnoteTabInAgendaOptionsPane()
            ' The footnote tab title is passed so the pane opens on that tab. The tip closes only
            ' after this call returns, and it stays open if the call throws.
            Engine.PowerPoint.OpenPresentationOptionsPane(Global.LorviLin.Common.Language.Messages.Instance.Footnote.Tab.Title)
            CloseCommand.Execute(Nothing)
        End Sub
    End Class
End Namespace
