Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking
Namespace Onboarding.ViewModel.PowerPoint.General

    ''' <summary>
    ''' The PowerPointGeneralOnboardingPart1ViewModel class is a view model that represents the onboarding process for general features in Microsoft PowerPoint.
    ''' It extends the OnboardingViewModelBase class and implements the IPowerPointGeneralOnboardingViewModel, IInAppMessageWithSecondaryButtonViewModel, and IInAppMessageWithVideoViewModel interfaces.
    ''' </summary>
    ''' <remarks>
    ''' This class is responsible for managing the state and behavior of the onboarding process.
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
    Public Class PowerPointGeneralOnboardingPart1ViewModel
        Inherits OnboardingViewModelBase
        Implements IPowerPointGeneralOnboardingViewModel, Interfaces.IInAppMessageWithSecondaryButtonViewModel, Interfaces.IInAppMessageWithVideoViewModel

        ''' <summary>
        ''' Set once by the constructor. AdvanceOnboarding uses it to announce that this step is
        ''' done.
        ''' </summary>
        Private ReadOnly _eventDispatcher As Global.LorviLin.Common.Event.IEventDispatcher
        Sub New(eventDispatcher As Global.LorviLin.Common.Event.IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        ''' <summary>
        ''' These initializers run once per instance, so the localized texts are read when the tip
        ''' is created and do not follow later changes to the messages.
        ''' </summary>
        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointLibraryTitle
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointLibrarySubtitle
        ''' <summary>
        ''' The button is found by its displayed name, its group name from the localized messages
        ''' and the push-button role, so these strings must match the ribbon captions.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New Tools.WindowsAPI.Accessibility.RibbonElement(Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.LibraryButtonName, Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.ContentGroupName, System.Windows.Forms.AccessibleRole.PushButton)
        ''' <summary>
        ''' Steps run from 1 to 3 across Part1, Part2 and Part3. Adding or removing a part means
        ''' changing StepCount in all three.
        ''' </summary>
        Public ReadOnly Property StepCount As Integer = 3 Implements IPowerPointGeneralOnboardingViewModel.StepCount
        Public ReadOnly Property StepIndex As Integer = 1 Implements IPowerPointGeneralOnboardingViewModel.StepIndex
        Public ReadOnly Property ButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Powerpoint General Onboarding - Advance Onboarding") Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Global.LorviLin.Common.Language.Messages.Common2.Next Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonText
        Public ReadOnly Property SecondaryButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "PowerPoint General Onboarding - Open Library Endpoint") Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
        Public ReadOnly Property SecondaryButtonText As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.LearnMore Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
        ''' <summary>
        ''' The file name brings its own leading backslash, so OnboardingVideosPath is joined
        ''' without adding a separator. New Uri throws during construction if the result is not an
        ''' absolute path.
        ''' </summary>
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{Global.LorviLin.Common.Config.FileSystem.OnboardingVideosPath}{"\Ppt Lib.mp4"}") Implements Interfaces.IInAppMessageWithVideoViewModel.VideoAddress

        Private Sub AdvanceOnboarding()
            ' The flag is set before dispatching, so the tip is already marked for closing when
            ' handlers of the completed event run. It stays marked even if dispatch fails.
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New Domain.Events.PowerPointGeneralOnboardingPart1Completed())
        End Sub

        Private Shared Sub OpenSecondaryButtonEndpoint()
            ' If Process.Start throws, the tracking call below is skipped, so only pages that
            ' opened are counted.
            System.Diagnostics.Process.Start(Global.LorviLin.Common.Config.OnboardingEndpoints.Instance.LibraryTutorialVideo)
            StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Library", OfficeAppType.PowerPoint))
        End Sub

    End Class
End Namespace
