' Presents step 2 of 3 of the Word general onboarding, highlighting the ribbon button named by the
' localized update-button and Excel-data-group strings and pointing its video at a local file. The
' Next button marks the view model to close and dispatches WordGeneralOnboardingPart2Completed.
' The Learn more button opens the link-basics tutorial video endpoint and records a stats action
' tagged with the topic and the Word app type.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Event
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports LorviLin.Stats.Tracking

Namespace Onboarding.ViewModel.Word.General
Public Class WordGeneralOnboardingPart2ViewModel
    Inherits OnboardingViewModelBase
    Implements IWordGeneralOnboardingViewModel, IInAppMessageWithSecondaryButtonViewModel, IInAppMessageWithVideoViewModel

    Private ReadOnly _eventDispatcher As IEventDispatcher

    Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.UpdateTitle
    Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.UpdateSubtitle
    Public Overrides Property ElementToHighlight As IHighlightableElement
    Public ReadOnly Property StepCount As Integer = 3 Implements IWordGeneralOnboardingViewModel.StepCount
    Public ReadOnly Property StepIndex As Integer = 2 Implements IWordGeneralOnboardingViewModel.StepIndex
    Public ReadOnly Property ButtonCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(AddressOf AdvanceOnboarding, True, "Word General Onboarding - Advance Onboarding") Implements IWordGeneralOnboardingViewModel.ButtonCommand
    Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IWordGeneralOnboardingViewModel.ButtonText
    Public ReadOnly Property SecondaryButtonCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Word General Onboarding - Open Export Basics Endpoint") Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
    Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
    ''' <summary>
    ''' Built when the instance is created by appending the file name to the configured videos
    ''' folder. Uri(String) throws UriFormatException unless that folder path is absolute.
    ''' </summary>
    Public ReadOnly Property VideoAddress As Uri = New Uri(FileSystem.OnboardingVideosPath + "\Word Link.mp4") Implements IInAppMessageWithVideoViewModel.VideoAddress

    Public Sub New(eventDispatcher As IEventDispatcher)
        ' The highlight target is built here from localized names and a push-button role rather
        ' than injected, as the fresh-icons screens do.
        ElementToHighlight = New RibbonElement(Messages.Instance.Onboarding.WordRibbon.UpdateButtonName, Messages.Instance.Onboarding.WordRibbon.ExcelDataGroupName, AccessibleRole.PushButton)
        _eventDispatcher = eventDispatcher
    End Sub

    ''' <summary>
    ''' Relies on the dispatcher saved by the constructor, so that dispatcher must be non-null by
    ''' the time the Next button is pressed.
    ''' </summary>
    Private Sub AdvanceOnboarding()
        ShouldBeClosed = True
        _eventDispatcher.Dispatch(New WordGeneralOnboardingPart2Completed())
    End Sub

    ''' <summary>
    ''' Shared because it touches no instance state. The stats action is recorded only after
    ''' Process.Start returns, so a launch that throws leaves nothing tracked.
    ''' </summary>
    Private Shared Sub OpenSecondaryButtonEndpoint()
        Process.Start(OnboardingEndpoints.Instance.ExcelToPowerPointOrWordLinkBasicsTutorialVideo)
        StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Excel to PowerPoint/Word Link", OfficeAppType.Word))
    End Sub
End Class
End Namespace
