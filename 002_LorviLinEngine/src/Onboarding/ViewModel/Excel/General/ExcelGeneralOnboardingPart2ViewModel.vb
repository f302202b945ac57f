' Describes the second of three Excel general onboarding steps, which highlights the PowerPoint
' export drop-down button inside the export-and-resize ribbon group and plays a local video about
' linking Excel to PowerPoint. Next sets ShouldBeClosed and then dispatches
' ExcelGeneralOnboardingPart2Completed through the injected event dispatcher. Learn More starts
' the link-basics tutorial endpoint and records an OnboardingLearnMoreButtonClicked action tagged
' with Excel. Step numbers and texts are fixed per instance, since auto-property initializers are
' evaluated once when the object is built.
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
Imports System.Diagnostics
Imports LorviLin.Common.Enums

Namespace Onboarding.ViewModel.Excel.General
    Public Class ExcelGeneralOnboardingPart2ViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelGeneralOnboardingViewModel
        Implements IInAppMessageWithSecondaryButtonViewModel
        Implements IInAppMessageWithVideoViewModel

        Public ReadOnly Property StepCount As Integer = 3 Implements IExcelGeneralOnboardingViewModel.StepCount
        Public ReadOnly Property StepIndex As Integer = 2 Implements IExcelGeneralOnboardingViewModel.StepIndex
        ''' <summary>
        ''' The initializer runs before the constructor body assigns _eventDispatcher. That order is
        ''' harmless because the command only calls AdvanceOnboarding later, when it is executed,
        ''' and by then the dispatcher is set.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Excel General Onboarding - Advance Onboarding") _
            Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Common2.Next _
            Implements IInAppMessageWithButtonViewModel.ButtonText
        Public ReadOnly Property SecondaryButtonCommand As ICommand = New ActionCommand(AddressOf OpenSecondaryButtonEndpoint, True, "Excel General Onboarding - Open Export Basics Endpoint") _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonCommand
        Public ReadOnly Property SecondaryButtonText As String = Messages.Instance.Onboarding.LearnMore _
            Implements IInAppMessageWithSecondaryButtonViewModel.SecondaryButtonText
        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.PowerPointExportTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.PowerPointExportSubtitle
        Public ReadOnly Property VideoAddress As Uri = New Uri($"{FileSystem.OnboardingVideosPath}\Excel To Ppt.mp4") _
            Implements IInAppMessageWithVideoViewModel.VideoAddress
        ''' <summary>
        ''' The element is identified by its localized button label and group label together with
        ''' the drop-down button role.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(
                Messages.Instance.Onboarding.ExcelRibbon.PowerPointExportButtonName,
                Messages.Instance.Onboarding.ExcelRibbon.ExportAndResizeGroupName,
                AccessibleRole.ButtonDropDown)

        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        Private Sub AdvanceOnboarding()
            ' Closing is flagged before the dispatch, so this step stays marked to close even if
            ' handling of the completion event throws.
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New ExcelGeneralOnboardingPart2Completed())
        End Sub

        ''' <summary>
        ''' Shared because no instance state is read; the label "Excel to PowerPoint/Word Link" is
        ''' what the stats record for this step.
        ''' </summary>
        Private Shared Sub OpenSecondaryButtonEndpoint()
            Process.Start(OnboardingEndpoints.Instance.ExcelToPowerPointOrWordLinkBasicsTutorialVideo)
            StatsTracker.TrackSingleAction(
                LorviLinActions.OnboardingLearnMoreButtonClicked,
                New OnboardingLearnMoreMetadata("Excel to PowerPoint/Word Link", OfficeAppType.Excel))
        End Sub
    End Class
End Namespace
