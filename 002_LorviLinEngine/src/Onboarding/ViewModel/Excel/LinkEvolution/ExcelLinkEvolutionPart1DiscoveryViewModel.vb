' Drives the first of three in-app onboarding screens about Excel link evolution. It supplies the
' title, the subtitle, step position 1 of 3 and a Next button, and it points the highlight at the
' export-and-resize ribbon group. Pressing the button runs AdvanceOnboarding, which flags the
' message for closing and then reports through the injected dispatcher that part 1 was closed.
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
    Public Class ExcelLinkEvolutionPart1DiscoveryViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelLinkEvolutionViewModel

        Private ReadOnly _eventDispatcher As IEventDispatcher

        ''' <summary>
        ''' Sets the close flag before dispatching ExcelLinkEvolutionPart1Closed. The dispatcher
        ''' field is read only here, when the command fires, which is after the constructor has
        ''' assigned it.
        ''' </summary>
        Private Sub AdvanceOnboarding()
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New ExcelLinkEvolutionPart1Closed())
        End Sub

        ''' <summary>
        ''' Must stay declared above ButtonCommand, because VB runs property initializers in source
        ''' order and ButtonCommand would otherwise copy Nothing.
        ''' </summary>
        Private ReadOnly Property AdvanceOnboardingCommand() As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Excel Link Evolution - Advance Onboarding")

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.LinkEvolution.FirstScreenTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.LinkEvolution.FirstScreenSubtitle
        ''' <summary>
        ''' Passes Nothing where Parts 2 and 3 pass a button name, so only the group name and role
        ''' are given here.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(Nothing, Messages.Instance.Onboarding.ExcelRibbon.ExportAndResizeGroupName, AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IInAppMessageWithActionButtonViewModel.StepCount
        Public ReadOnly Property StepIndex As Integer = 1 Implements IInAppMessageWithActionButtonViewModel.StepIndex
        Public ReadOnly Property ButtonCommand As ICommand = AdvanceOnboardingCommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IInAppMessageWithButtonViewModel.ButtonText

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub
    End Class
End Namespace
