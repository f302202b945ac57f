' Second of the three Excel link evolution screens, shown as step 2 of 3, highlighting the
' advanced export button inside the same export-and-resize ribbon group that Part 1 uses. Its Next
' button closes this message and dispatches ExcelLinkEvolutionPart2Completed. That is a different
' event type from the Part1Closed event the first screen sends, so listeners must subscribe to
' each one separately.
Imports System.Windows.Input
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports System.Windows.Forms
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility

Namespace Onboarding.ViewModel.Excel.LinkEvolution
    Public Class ExcelLinkEvolutionPart2DiscoveryViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelLinkEvolutionViewModel

        Private ReadOnly _eventDispatcher As IEventDispatcher
        ''' <summary>
        ''' Follows the same order as Part 1: the flag is raised first, then the event goes out
        ''' through the dispatcher passed to the constructor.
        ''' </summary>
        Private Sub AdvanceOnboarding()
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New ExcelLinkEvolutionPart2Completed())
        End Sub

        ''' <summary>
        ''' Initialized before ButtonCommand, which reads it, so swapping the two declarations would
        ''' leave the button with no command.
        ''' </summary>
        Private ReadOnly Property AdvanceOnboardingCommand() As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Excel Link Evolution - Advance Onboarding")

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.LinkEvolution.SecondScreenTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.LinkEvolution.SecondScreenSubtitle
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(Messages.Instance.Onboarding.ExcelRibbon.AdvancedExportButtonName, Messages.Instance.Onboarding.ExcelRibbon.ExportAndResizeGroupName, AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IInAppMessageWithActionButtonViewModel.StepCount
        ''' <summary>
        ''' Must agree with StepCount and with the other two parts so the step indicator reads 2 of
        ''' 3.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 2 Implements IInAppMessageWithActionButtonViewModel.StepIndex
        Public ReadOnly Property ButtonCommand As ICommand = AdvanceOnboardingCommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IInAppMessageWithButtonViewModel.ButtonText

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub
    End Class
End Namespace
