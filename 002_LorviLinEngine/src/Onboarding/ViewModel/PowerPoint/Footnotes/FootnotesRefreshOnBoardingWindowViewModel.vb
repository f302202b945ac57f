' Describes the last step of a two-step in-app message about refreshing footnotes. It supplies
' localized title and subtitle texts and points the highlight at a ribbon element found by tag and
' group resource ids. It offers no button command of its own.
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Namespace Onboarding.ViewModel.PowerPoint.Footnotes

    ''' <summary>
    ''' The FootnotesRefreshOnBoardingWindowViewModel class handles the onboarding process for refreshing footnotes in a PowerPoint presentation.
    ''' It provides the title, subtitle, and step information for the onboarding process.
    ''' </summary>
    Public Class FootnotesRefreshOnBoardingWindowViewModel
        Inherits OnboardingViewModelBase
        Implements IMultiStepInAppMessageViewModel

        ''' <summary>
        ''' This is the same group id the footnote customization message uses, so both messages
        ''' point into one ribbon group.
        ''' </summary>
        Private Const RibbonGroupId As String = "TocGroupWithFootnotes"
        Private Const RibbonTag As String = "RefreshTocButton"

        Public Overrides ReadOnly Property Title As String = Global.LorviLin.Common.Language.Messages.Instance.Footnote.OnBoarding.Refresh.Title
        Public Overrides ReadOnly Property SubTitle As String = Global.LorviLin.Common.Language.Messages.Instance.Footnote.OnBoarding.Refresh.Description
        ''' <summary>
        ''' The role passed here is Grouping, not the PushButton role that the sibling messages use.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = CType(RibbonElement.FromResourceIds(RibbonTag, RibbonGroupId, System.Windows.Forms.AccessibleRole.Grouping), IHighlightableElement)
        Public ReadOnly Property StepCount As Integer = 2 Implements IMultiStepInAppMessageViewModel.StepCount
        ''' <summary>
        ''' Indices are 1-based, as in the three-step general messages that run 1..3. So index 2 of
        ''' count 2 marks this as the final step.
        ''' </summary>
        Public ReadOnly Property StepIndex As Integer = 2 Implements IMultiStepInAppMessageViewModel.StepIndex
    End Class
End Namespace
