Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking
Namespace Onboarding.ViewModel.PowerPoint.General

    ''' <summary>
    ''' The PowerPointGeneralOnboardingPart3ViewModel class is a view model that represents the onboarding process for general features in Microsoft PowerPoint.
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
    Public Class PowerPointGeneralOnboardingPart3ViewModel
        Inherits OnboardingViewModelBase
        Implements IPowerPointGeneralOnboardingViewModel, Interfaces.IInAppMessageWithSecondaryButtonViewModel, Interfaces.IInAppMessageWithVideoViewModel

        ''' <summary>
        ''' This is the last step of the three-part tour. It has no event dispatcher, so finishing
        ''' it raises no completion event.
        ''' </summary>
        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.UpdateTitle
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.UpdateSubtitle
        Public Overrides Property ElementToHighlight As IHighlightableElement = New Tools.WindowsAPI.Accessibility.RibbonElement(Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.UpdateButtonName, Global.LorviLin.Common.Language.Messages.Instance.Onboarding.PowerPointRibbon.ExcelDataGroupName, System.Windows.Forms.AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IPowerPointGeneralOnboardingViewModel.StepCount
        ''' <summary>
        ''' StepIndex equals StepCount, which marks the final step.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 3 Implements IPowerPointGeneralOnboardingViewModel.StepIndex
        ''' <summary>
        ''' The primary button only closes the tip. The instance read from CloseCommand at
        ''' construction is the one kept.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As System.Windows.Input.ICommand = CloseCommand Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.GotIt Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.ButtonText
        Public ReadOnly Property SecondaryButtonCommand As System.Windows.Input.ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "PowerPoint General Onboarding - Open Export Basics Endpoint") Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
        Public ReadOnly Property SecondaryButtonText As String = Global.LorviLin.Common.Language.Messages.Instance.Onboarding.LearnMore Implements Interfaces.IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
        ''' <summary>
        ''' This is joined the same way as in the other parts: OnboardingVideosPath without a
        ''' trailing separator, plus "\Ppt Link.mp4". An invalid result makes New Uri throw while
        ''' the view model is constructed.
        ''' </summary>
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{Global.LorviLin.Common.Config.FileSystem.OnboardingVideosPath}{"\Ppt Link.mp4"}") Implements Interfaces.IInAppMessageWithVideoViewModel.VideoAddress

        Private Shared Sub OpenSecondaryButtonEndpoint()
            ' This method is Shared, so it touches no state of the tip and leaves the tip open.
            ' Tracking runs only if Process.Start returns without throwing.
            System.Diagnostics.Process.Start(Global.LorviLin.Common.Config.OnboardingEndpoints.Instance.ExcelToPowerPointOrWordLinkBasicsTutorialVideo)
            ' The label names the linked feature rather than the Update button this tip
            ' highlights.
            StatsTracker.TrackSingleAction(LorviLinActions.OnboardingLearnMoreButtonClicked, New OnboardingLearnMoreMetadata("Excel to PowerPoint/Word Link", OfficeAppType.PowerPoint))
        End Sub
    End Class
End Namespace
