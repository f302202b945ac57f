' Presents the final step, 3 of 3, of the Word general onboarding. It highlights the smart-check
' drop-down button in the ribbon's content group and points its video at Smartcheck.mp4 in the
' onboarding videos folder. Its Got it button reuses the inherited CloseCommand, so unlike step 2
' it needs no event dispatcher and dispatches no completion event. The Learn more button opens the
' Word tutorial video endpoint and logs the click with the Smart Check topic and the Word app
' type.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace Onboarding.ViewModel.Word.General
Public Class WordGeneralOnboardingPart3ViewModel
    Inherits OnboardingViewModelBase
    Implements IWordGeneralOnboardingViewModel, IInAppMessageWithSecondaryButtonViewModel, IInAppMessageWithVideoViewModel

    Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.SmartCheckTitle
    Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.SmartCheckSubtitle
    ''' <summary>
    ''' Assigned in the initializer because the class declares no constructor. It names
    ''' ButtonDropDown as the role, where step 2 names PushButton.
    ''' </summary>
    Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(Messages.Instance.Onboarding.WordRibbon.SmartCheckButtonName, Messages.Instance.Onboarding.WordRibbon.ContentGroupName, AccessibleRole.ButtonDropDown)
    Public ReadOnly Property StepCount As Integer = 3 Implements IWordGeneralOnboardingViewModel.StepCount
    Public ReadOnly Property StepIndex As Integer = 3 Implements IWordGeneralOnboardingViewModel.StepIndex
    Public ReadOnly Property ButtonCommand As ICommand = CloseCommand Implements IWordGeneralOnboardingViewModel.ButtonCommand
    Public ReadOnly Property ButtonText As String = Messages.Instance.Onboarding.GotIt Implements IWordGeneralOnboardingViewModel.ButtonText
    Public ReadOnly Property SecondaryButtonCommand As ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Word General Onboarding - Open Smart Check Endpoint") Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
    Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
    ''' <summary>
    ''' Same rule as step 2: the videos folder must be an absolute path, or creating this view model
    ''' throws UriFormatException.
    ''' </summary>
    Public ReadOnly Property VideoAddress As Uri = New Uri($"{FileSystem.OnboardingVideosPath}\Smartcheck.mp4") Implements IInAppMessageWithVideoViewModel.VideoAddress

    Private Shared Sub OpenSecondaryButtonEndpoint()
        Process.Start(OnboardingEndpoints.Instance.WordTutorialVideo)
        StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Smart Check", OfficeAppType.Word))
    End Sub
End Class
End Namespace
