' View model for the second screen of the three-screen Fresh Icons onboarding. It supplies the
' title, subtitle, step position and a Next button. The button closes the screen and dispatches
' FreshIconsPart2Completed for the flow to continue. The highlighted element is passed in by the
' creator.
Imports System.Windows.Input
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Event
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.ViewModel.Common.FreshIcons
    Public Class FreshIconsPart2ViewModel
        Inherits OnboardingViewModelBase
        Implements IFreshIconsOnboardingViewModel

        Private ReadOnly _eventDispatcher As IEventDispatcher

        ''' <summary>
        ''' Auto-property initializers run in declaration order before the constructor body. This
        ''' command must stay above ButtonCommand, or ButtonCommand would capture Nothing.
        ''' </summary>
        Private ReadOnly Property AdvanceOnboardingCommand As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Fresh Icons Evolution - Advance Onboarding")

        Public Sub New(eventDispatcher As IEventDispatcher, elementToHighlight As IHighlightableElement)
            Me._eventDispatcher = eventDispatcher
            Me.ElementToHighlight = elementToHighlight
        End Sub

        ''' <summary>
        ''' Title and SubTitle are read once when the object is built, so later changes to the
        ''' message source do not reach this instance.
        ''' </summary>
        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.FreshIcons.SecondScreenTitle

        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.FreshIcons.SecondScreenSubtitle

        Public Overrides Property ElementToHighlight As IHighlightableElement

        Public ReadOnly Property StepCount As Integer = 3 Implements IFreshIconsOnboardingViewModel.StepCount

        Public ReadOnly Property StepIndex As Integer = 2 Implements IFreshIconsOnboardingViewModel.StepIndex


        Public ReadOnly Property ButtonCommand As ICommand = AdvanceOnboardingCommand Implements IFreshIconsOnboardingViewModel.ButtonCommand

        Private Sub AdvanceOnboarding()
            ' The close flag is set before the dispatch, so the screen is already marked for
            ' closing when the completion event is handled.
            Me.ShouldBeClosed = True
            _eventDispatcher.Dispatch(New FreshIconsPart2Completed)
        End Sub

        Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IFreshIconsOnboardingViewModel.ButtonText
    End Class
End Namespace
