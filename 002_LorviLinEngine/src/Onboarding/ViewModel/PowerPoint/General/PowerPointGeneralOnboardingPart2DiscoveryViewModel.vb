Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking
Namespace Onboarding.ViewModel.PowerPoint.General

    ''' <summary>
    ''' The PowerPointGeneralOnboardingPart2ViewModel class is a view model that represents the second part of the onboarding process for general features in Microsoft PowerPoint.
    ''' It extends the OnboardingViewModelBase class and implements the IPowerPointGeneralOnboardingViewModel, IInAppMessageWithSecondaryButtonViewModel, and IInAppMessageWithVideoViewModel interfaces.
    ''' </summary>
    ''' <remarks>
    ''' This class is responsible for managing the state and behavior of the second part of the onboarding process.
    ''' It provides properties to access the title, subtitle, element to highlight, step count, step index, button commands, button text, secondary button commands, secondary button text, and video address.
    ''' It also includes methods to handle button clicks and initiate the onboarding process.
    '''
    ''' </remarks>
    ''' <seealso cref="OnboardingViewModelBase"/>
    ''' <seealso cref="IPowerPointGeneralOnboardingViewModel"/>
    ''' <seealso cref="IInAppMessageWithSecondaryButtonViewModel"/>
    ''' <seealso cref="IInAppMessageWithVideoViewModel"/>
    ''' <seealso cref="ActionCommand"/>
    ''' <seealso cref="OnboardingLearnMoreMetadata"/>
    ''' <seealso cref="IHighlightableElement"/>
    ''' <seealso cref="OfficeAppType"/>
    Public Class PowerPointGeneralOnboardingPart2DiscoveryViewModel
        Inherits OnboardingViewModelBase
        Implements IPowerPointGeneralOnboardingViewModel, Interfaces.IInAppMessageWithSecondaryButtonViewModel, Interfaces.IInAppMessageWithVideoViewModel

        ''' <summary>
        ''' AdvanceOnboarding needs this to dispatch PowerPointGeneralOnboardingPart2Completed.
        ''' </summary>
        Private ReadOnly _eventDispatcher As Global.LorviLin.Common.Event.IEventDispatcher
        Sub New(eventDispatcher As Global.LorviLin.Common.Event.IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        ''' <summary>
        ''' Read once when the instance is built, so later changes to the messages are not
        ''' reflected.
        ''' </summary>
        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.SlideCheckTitle
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.SlideCheckSubtitle
        ''' <summary>
        ''' This uses the same ContentGroupName as Part1, so both tips point into one ribbon group
        ''' and differ only by button name.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New Tools.WindowsAPI.Accessibility.RibbonElement(Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.SlideCheckButtonName, Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.ContentGroupName, System.Windows.Forms.AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IPowerPointGeneralOnboardingViewModel.StepCount
        ''' <summary>
        ''' This is the middle of three steps. StepCount must stay equal to the value in Part1 and
        ''' Part3.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 2 Implements IPowerPointGeneralOnboardingViewModel.StepIndex
        ''' <summary>
        ''' The descriptive text is identical to that of Part1's advance command.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Powerpoint General Onboarding - Advance Onboarding") Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Global.LorviLin.Common.Language.Messages.Common2.Next Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonText
        Public ReadOnly Property SecondaryButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "PowerPoint General Onboarding - Open Slide Check Endpoint") Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
        Public ReadOnly Property SecondaryButtonText As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.LearnMore Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
        ''' <summary>
        ''' OnboardingVideosPath is joined with "\Ppt slidecheck.mp4" without adding a separator.
        ''' New Uri throws during construction if the combined text is not an absolute path.
        ''' </summary>
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{Global.LorviLin.Common.Config.FileSystem.OnboardingVideosPath}{"\Ppt slidecheck.mp4"}") Implements Interfaces.IInAppMessageWithVideoViewModel.VideoAddress

        Private Sub AdvanceOnboarding()
            ' Closing is flagged before the event is dispatched, so handlers of
            ' PowerPointGeneralOnboardingPart2Completed see this tip as already closing.
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New Domain.Events.PowerPointGeneralOnboardingPart2Completed())
        End Sub

        Private Shared Sub OpenSecondaryButtonEndpoint()
            ' A failure in Process.Start ends the method before tracking, so failed opens are not
            ' counted. The tip itself stays open either way.
            System.Diagnostics.Process.Start(Global.LorviLin.Common.Config.OnboardingEndpoints.Instance.SlideCheckTutorialVideo)
            StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Slide Check", OfficeAppType.PowerPoint))
        End Sub
    End Class
End Namespace
