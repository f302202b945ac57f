' Describes the last of three Excel general onboarding steps, which highlights the library button
' in the ribbon's other group and plays a local library video. Unlike the first two steps, it
' dispatches no completion event and takes no dispatcher. Its Got It button is the base class's
' CloseCommand itself, so finishing only closes the message. Learn More opens the library tutorial
' endpoint and records a stats action tagged with Excel.
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Onboarding.Stats
Imports LorviLin.Common.Enums

Namespace Onboarding.ViewModel.Excel.General
    Public Class ExcelGeneralOnboardingPart3ViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelGeneralOnboardingViewModel
        Implements IInAppMessageWithSecondaryButtonViewModel
        Implements IInAppMessageWithVideoViewModel

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.ExcelLibraryTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.ExcelLibrarySubtitle

        Public ReadOnly Property StepCount As Integer = 3 Implements IExcelGeneralOnboardingViewModel.StepCount
        ''' <summary>
        ''' StepIndex equals StepCount here, 3 of 3, which marks this as the final step.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 3 Implements IExcelGeneralOnboardingViewModel.StepIndex

        ''' <summary>
        ''' The base constructor has already run when this initializer executes, so the current
        ''' CloseCommand is captured once. A later reassignment of CloseCommand would not reach this
        ''' property.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As ICommand = CloseCommand _
            Implements IInAppMessageWithButtonViewModel.ButtonCommand

        Public ReadOnly Property ButtonText As String = Messages.Instance.Onboarding.GotIt _
            Implements IInAppMessageWithButtonViewModel.ButtonText

        Public ReadOnly Property SecondaryButtonCommand As ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Excel General Onboarding - Open Library Endpoint") _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand

        Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText

        ''' <summary>
        ''' A relative OnboardingVideosPath would make New Uri throw and the constructor fail.
        ''' </summary>
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{FileSystem.OnboardingVideosPath}\Excel Lib.mp4") _
            Implements IInAppMessageWithVideoViewModel.VideoAddress

        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(
                Messages.Instance.Onboarding.ExcelRibbon.LibraryButtonName,
                Messages.Instance.Onboarding.ExcelRibbon.OtherGroupName,
                AccessibleRole.PushButton)

        ''' <summary>
        ''' Shared because it reads no instance state; Process.Start receives the endpoint value as
        ''' it is.
        ''' </summary>
        Private Shared Sub OpenSecondaryButtonEndpoint()
            Process.Start(OnboardingEndpoints.Instance.LibraryTutorialVideo)
            StatsTracker.TrackSingleAction(
                LorviLinActions.OnboardingLearnMoreButtonClicked,
                New OnboardingLearnMoreMetadata("Library", OfficeAppType.Excel))
        End Sub

    End Class
End Namespace
