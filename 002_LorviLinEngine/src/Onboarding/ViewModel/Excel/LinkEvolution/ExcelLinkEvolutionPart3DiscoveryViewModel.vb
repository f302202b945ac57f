' Last of the three Excel link evolution screens, shown as step 3 of 3, highlighting the
' highlight-links button in the export-and-resize ribbon group. Unlike Parts 1 and 2, it takes no
' dispatcher and has no constructor. Its Got it button only raises ShouldBeClosed, so finishing
' the sequence sends no domain event from here.
Imports System.Windows.Input
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports System.Windows.Forms
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility

Namespace Onboarding.ViewModel.Excel.LinkEvolution
    Public Class ExcelLinkEvolutionPart3DiscoveryViewModel
        Inherits OnboardingViewModelBase
        Implements IExcelLinkEvolutionViewModel
        ''' <summary>
        ''' Has the same effect as the inherited CloseCommand, since both only set the flag.
        ''' </summary>
        Private Sub AdvanceOnboarding()
            ShouldBeClosed = True
        End Sub

        ''' <summary>
        ''' Declared above ButtonCommand because initializers run in order and ButtonCommand copies
        ''' this value.
        ''' </summary>
        Private ReadOnly Property AdvanceOnboardingCommand() As ICommand = New ActionCommand(AddressOf AdvanceOnboarding, True, "Excel Link Evolution - Advance Onboarding")

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.LinkEvolution.ThirdScreenTitle
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.LinkEvolution.ThirdScreenSubtitle
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(Messages.Instance.Onboarding.ExcelRibbon.HighlightLinksButtonName, Messages.Instance.Onboarding.ExcelRibbon.ExportAndResizeGroupName, AccessibleRole.PushButton)
        Public ReadOnly Property StepCount As Integer = 3 Implements IInAppMessageWithActionButtonViewModel.StepCount
        Public ReadOnly Property StepIndex As Integer = 3 Implements IInAppMessageWithActionButtonViewModel.StepIndex
        Public ReadOnly Property ButtonCommand As ICommand = AdvanceOnboardingCommand Implements IInAppMessageWithButtonViewModel.ButtonCommand
        Public ReadOnly Property ButtonText As String = Messages.Instance.Onboarding.GotIt Implements IInAppMessageWithButtonViewModel.ButtonText
    End Class
End Namespace
