' Drives step one of a two-step footnote onboarding window, showing the insertion title and
' description and highlighting the ribbon element tagged as the section button within the footnote
' TOC group. Its Next button closes this message and dispatches an event that moves on to the
' refresh step.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Event
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Onboarding.ViewModel.PowerPoint.Footnotes
    Public Class FootnoteInsertionOnBoardingWindowViewModel
        Inherits OnboardingViewModelBase
        Implements IInAppMessageWithButtonViewModel
        Implements IMultiStepInAppMessageViewModel

        ''' <summary>
        ''' Group and tag ids passed to FromResourceIds; the element is matched with the grouping
        ''' accessible role rather than a button role.
        ''' </summary>
        Private Const RibbonGroupId As String = "TocGroupWithFootnotes"
        Private Const RibbonTag As String = "SectionButton"
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
            ElementToHighlight = Accessibility.RibbonElement.
                FromResourceIds(RibbonTag, RibbonGroupId, AccessibleRole.Grouping)
        End Sub

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Footnote.OnBoarding.Insert.Title

        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Footnote.OnBoarding.Insert.Description

        Public Overrides Property ElementToHighlight As IHighlightableElement

        ''' <summary>
        ''' Command bound to the Next button; it runs ShowRefreshOnBoarding, and the string labels
        ''' the action as the advance to the footnote refresh step.
        ''' </summary>
        Public ReadOnly Property ButtonCommand As ICommand = New ActionCommand(AddressOf ShowRefreshOnBoarding, True, "Powerpoint Onboarding - Advance To - Footnote Refresh") Implements IInAppMessageWithButtonViewModel.ButtonCommand

        Public ReadOnly Property ButtonText As String = Messages.Common2.Next Implements IInAppMessageWithButtonViewModel.ButtonText

        ''' <summary>
        ''' Fixed at step one of two for the multi-step indicator.
        ''' </summary>
        Public ReadOnly Property StepCount As Integer = 2 Implements IMultiStepInAppMessageViewModel.StepCount

        Public ReadOnly Property StepIndex As Integer = 1 Implements IMultiStepInAppMessageViewModel.StepIndex

        ''' <summary>
        ''' Marks this window for closing, then publishes the event that asks for the refresh
        ''' onboarding.
        ''' </summary>
        Private Sub ShowRefreshOnBoarding()
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New PowerPointFootnotesOnBoardingFromInsertToRefresh())
        End Sub
    End Class
End Namespace
