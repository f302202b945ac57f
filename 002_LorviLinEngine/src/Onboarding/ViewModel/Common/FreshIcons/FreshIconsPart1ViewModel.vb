' Drives the first of three fresh-icons onboarding screens. It shows the first-screen title and
' subtitle, highlights whatever element its creator passes in, and wires the Next button to a
' private command. Pressing the button marks the view model as ready to close, then dispatches
' FreshIconsPart1Completed through the injected event dispatcher.
Imports System.Windows.Input
Imports LorviLin.Common.Event
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Onboarding.ViewModel.Common.FreshIcons
Public Class FreshIconsPart1ViewModel
    Inherits OnboardingViewModelBase
    Implements IFreshIconsOnboardingViewModel

    Private ReadOnly _eventDispatcher As IEventDispatcher

    Public Sub New(eventDispatcher As IEventDispatcher, elementToHighlight As IHighlightableElement)
        _eventDispatcher = eventDispatcher
        Me.ElementToHighlight = elementToHighlight
    End Sub

    Private Sub AdvanceOnboarding()
        ShouldBeClosed = True
        _eventDispatcher.Dispatch(New FreshIconsPart1Completed())
    End Sub

    ''' <summary>
    ''' Auto-property initializers run in declaration order. This property must stay declared above
    ''' ButtonCommand, or ButtonCommand would capture Nothing when it copies this value.
    ''' </summary>
    Private ReadOnly Property AdvanceOnboardingCommand As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Fresh Icons - Advance Onboarding")

    Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.FreshIcons.FirstScreenTitle
    Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.FreshIcons.FirstScreenSubtitle

    Public Overrides Property ElementToHighlight As IHighlightableElement
    Public ReadOnly Property StepCount As Integer = 3 Implements IFreshIconsOnboardingViewModel.StepCount
    Public ReadOnly Property StepIndex As Integer = 1 Implements IFreshIconsOnboardingViewModel.StepIndex
    Public ReadOnly Property ButtonCommand As ICommand = AdvanceOnboardingCommand Implements IFreshIconsOnboardingViewModel.ButtonCommand
    Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IFreshIconsOnboardingViewModel.ButtonText
End Class
End Namespace
