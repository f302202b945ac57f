' Supplies the last fresh-icons onboarding screen, step 3 of 3, with the third-screen title and
' subtitle and a Got it button. Unlike step 1 it takes no event dispatcher. Its button reuses the
' inherited CloseCommand, so finishing dispatches no completion event from this class. The
' highlighted element is whatever the caller passes in.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.ViewModel.Common.FreshIcons
Public Class FreshIconsPart3ViewModel
    Inherits OnboardingViewModelBase
    Implements IFreshIconsOnboardingViewModel

    Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.FreshIcons.ThirdScreenTitle
    Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.FreshIcons.ThirdScreenSubtitle

    Public Overrides Property ElementToHighlight As IHighlightableElement
    Public ReadOnly Property StepCount As Integer = 3 Implements IFreshIconsOnboardingViewModel.StepCount
    Public ReadOnly Property StepIndex As Integer = 3 Implements IFreshIconsOnboardingViewModel.StepIndex
    Public ReadOnly Property ButtonCommand As ICommand = CloseCommand Implements IFreshIconsOnboardingViewModel.ButtonCommand
    Public ReadOnly Property ButtonText As String = Messages.Instance.Onboarding.GotIt Implements IFreshIconsOnboardingViewModel.ButtonText

    Public Sub New(elementToHighlight As IHighlightableElement)
        Me.ElementToHighlight = elementToHighlight
    End Sub
End Class
End Namespace
