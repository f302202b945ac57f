' Shows a PowerPoint in-app message that highlights the table-styles contextual menu window of an
' ExcelLinkContextualMenuOnboarding and closes itself when that window goes away. The single Got
' It button is the base CloseCommand.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.PowerPoint
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.ViewModel.PowerPoint.ExcelLinkContextualMenu
    Public Class ExcelLinkContextualMenuOnboardingViewModel
        Inherits OnboardingViewModelBase
        Implements IInAppMessageWithButtonViewModel

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.ExcelLinkContextualMenu.Title
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.ExcelLinkContextualMenu.Subtitle
        Public Overrides Property ElementToHighlight As IHighlightableElement

        Public ReadOnly Property ButtonCommand As ICommand = CloseCommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Instance.Onboarding.GotIt Implements IInAppMessageWithButtonViewModel.ButtonText

        ''' <summary>
        ''' The highlighted element comes from the onboarding rather than from an initializer. Its
        ''' Disappeared event runs CloseCommand, so the message ends the same way whether the user
        ''' clicks Got It or the window vanishes. A null window makes AddHandler throw
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(excelLinkContextualMenuOnboarding As ExcelLinkContextualMenuOnboarding)
            ElementToHighlight = excelLinkContextualMenuOnboarding.TableStylesContextualMenuWindow
            AddHandler ElementToHighlight.Disappeared, Sub() CloseCommand.Execute(Nothing)
        End Sub

    End Class
End Namespace
