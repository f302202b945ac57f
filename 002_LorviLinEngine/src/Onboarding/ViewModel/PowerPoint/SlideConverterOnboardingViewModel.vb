' Shows a PowerPoint in-app message about the slide converter, with texts from the assistant
' window messages and a Got It button that is the base CloseCommand.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports System.Windows.Forms
Namespace Onboarding.ViewModel.PowerPoint
    Public Class SlideConverterOnboardingViewModel
        Inherits OnboardingViewModelBase
        Implements IInAppMessageWithButtonViewModel

        Public Overrides ReadOnly Property Title As String = Messages.PowerPoint.SlideConverter.AssistantWindow.Title
        Public Overrides ReadOnly Property SubTitle As String = Messages.PowerPoint.SlideConverter.AssistantWindow.Text

        Public ReadOnly Property ButtonCommand As ICommand = CloseCommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.PowerPoint.SlideConverter.AssistantWindow.GotIt Implements IInAppMessageWithButtonViewModel.ButtonText

        ''' <summary>
        ''' Other view models pass label strings, but this element is built through FromResourceIds
        ''' from fixed identifiers for the gallery and its content group, with the drop-down button
        ''' role.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = RibbonElement.FromResourceIds("SlideConverterGallery", "ContentGroup", AccessibleRole.ButtonDropDown)
    End Class
End Namespace
