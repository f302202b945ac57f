' Drives the first of three Word general onboarding screens, about templates, shown as step 1 of 3
' with the templates drop-down highlighted in the ribbon content group and a local video. Its
' primary Next button closes the message and dispatches WordGeneralOnboardingPart1Completed. The
' secondary Learn more button leaves the message open. It launches the Word tutorial endpoint and
' records a stats action tagged with the templates feature and Word. The video address is built
' from the configured onboarding videos folder when the instance is created.
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Event
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports System.Windows.Forms
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility

Namespace Onboarding.ViewModel.Word.General
    ''' <summary>
    ''' View Model for Word general onboarding window part 1
    ''' </summary>
    ''' <seealso cref="LorviLin.Engine.Onboarding.ViewModel.OnboardingViewModelBase" />
    ''' <seealso cref="LorviLin.Engine.Onboarding.ViewModel.Interfaces.IInAppMessageViewModel" />
    ''' <seealso cref="LorviLin.Engine.Onboarding.ViewModel.Interfaces.IInAppMessageWithVideoViewModel" />
    Public Class WordGeneralOnboardingPart1ViewModel
        Inherits OnboardingViewModelBase
        Implements IWordGeneralOnboardingViewModel, IInAppMessageWithSecondaryButtonViewModel, IInAppMessageWithVideoViewModel

        ''' <summary>
        ''' Assigned in the constructor and used only by AdvanceOnboarding.
        ''' </summary>
        Private ReadOnly _eventDispatcher As IEventDispatcher

        ''' <inheritdoc />
        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.TemplatesTitle

        ''' <inheritdoc />
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.TemplatesSubtitle

        ''' <inheritdoc />
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(Messages.Instance.Onboarding.WordRibbon.TemplatesButtonName, Messages.Instance.Onboarding.WordRibbon.ContentGroupName, AccessibleRole.ButtonDropDown)

        ''' <inheritdoc />
        Public ReadOnly Property StepCount As Integer = 3 Implements IInAppMessageWithActionButtonViewModel.StepCount

        ''' <inheritdoc />
        Public ReadOnly Property StepIndex As Integer = 1 Implements IInAppMessageWithActionButtonViewModel.StepIndex

        ''' <inheritdoc />
        Public ReadOnly Property ButtonCommand As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Word General Onboarding - Advance Onboarding") Implements IInAppMessageWithButtonViewModel.ButtonCommand

        ''' <inheritdoc />
        Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IInAppMessageWithButtonViewModel.ButtonText

        ''' <inheritdoc />
        Public ReadOnly Property SecondaryButtonCommand As ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Word General Onboarding - Open Templates Endpoint") Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand

        ''' <inheritdoc />
        Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText

        ''' <inheritdoc />
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{FileSystem.OnboardingVideosPath}\Template Word.mp4") Implements IInAppMessageWithVideoViewModel.VideoAddress

        ''' <summary>
        ''' Property initializers, including both commands and the video Uri, run before this body,
        ''' so a videos path that Uri cannot parse makes construction fail.
        ''' </summary>
        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        ''' <summary>
        ''' Sets the flag first and then sends the event, in the same order as the Excel parts.
        ''' </summary>
        Private Sub AdvanceOnboarding()
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New WordGeneralOnboardingPart1Completed())
        End Sub

        ''' <summary>
        ''' Shared because it uses no instance state, and AddressOf still binds it to the instance's
        ''' secondary command.
        ''' </summary>
        Private Shared Sub OpenSecondaryButtonEndpoint()
            ' Hands the endpoint string to Process.Start. If that call throws, the tracking call
            ' below is skipped and no click is recorded.
            Process.Start(OnboardingEndpoints.Instance.WordTutorialVideo)
            ' The "Templates" label and OfficeAppType.Word identify, in the stats, which screen's
            ' Learn more button was clicked.
            StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Templates", OfficeAppType.Word))
        End Sub
    End Class
End Namespace
