' Describes the first of three Excel general onboarding steps, which points at the Smart Format
' ribbon button, shows a local tutorial video and offers two buttons. The primary Next button
' marks this message to close and then dispatches ExcelGeneralOnboardingPart1Completed through the
' injected dispatcher, so listeners of that event can move the onboarding on. The secondary Learn
' More button opens a tutorial endpoint and records a stats action. Texts, the highlighted element
' and the video address are read once in the property initializers, which run during construction.
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Event
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Common.Enums

Namespace Onboarding.ViewModel.Excel.General
    Public Class ExcelGeneralOnboardingPart1ViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelGeneralOnboardingViewModel
        Implements IInAppMessageWithSecondaryButtonViewModel
        Implements IInAppMessageWithVideoViewModel

        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.SmartFormatTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.SmartFormatSubtitle

        ''' <summary>
        ''' The group name is passed as String.Empty, while the later steps name a ribbon group.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(
                Messages.Instance.Onboarding.ExcelRibbon.SmartFormatButtonName,
                String.Empty,
                AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IExcelGeneralOnboardingViewModel.StepCount
        ''' <summary>
        ''' StepIndex is one-based: this is step 1 of StepCount 3, and Part2 and Part3 carry 2 and
        ''' 3.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 1 Implements IExcelGeneralOnboardingViewModel.StepIndex

        Public ReadOnly Property ButtonCommand As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Excel General Onboarding - Advance Onboarding") _
            Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Common2.Next _
            Implements IInAppMessageWithButtonViewModel.ButtonText
        Public ReadOnly Property SecondaryButtonCommand As ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Excel General Onboarding - Open Smart Format Endpoint") _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
        Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
        ''' <summary>
        ''' New Uri throws UriFormatException when the combined string is not an absolute path,
        ''' which makes the constructor fail.
        ''' </summary>
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{FileSystem.OnboardingVideosPath}\Excel Smart Format.mp4") _
            Implements IInAppMessageWithVideoViewModel.VideoAddress

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        Private Sub AdvanceOnboarding()
            ' Setting the flag before dispatching keeps this step marked to close even if handling
            ' of the completion event throws.
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New ExcelGeneralOnboardingPart1Completed())
        End Sub

        ''' <summary>
        ''' Shared because it reads no instance state; the tracked metadata names the feature and
        ''' Excel as the host app.
        ''' </summary>
        Private Shared Sub OpenSecondaryButtonEndpoint()
            Process.Start(OnboardingEndpoints.Instance.SmartFormatTutorialVideo)
            StatsTracker.TrackSingleAction(
                LorviLinActions.OnboardingLearnMoreButtonClicked,
                New OnboardingLearnMoreMetadata("Smart Format", OfficeAppType.Excel))
        End Sub

    End Class
End Namespace
