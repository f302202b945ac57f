' Builds the view models for the three-part fresh icons onboarding from dependencies supplied once
' at construction. The caller decides which UI element each part highlights. The factory passes
' the dispatcher only to Parts 1 and 2, while Part 3 receives just its element. Each Create call
' returns a new instance, so the close state of one instance is not shared with another.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.ViewModel.Common.FreshIcons
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.ViewModel.Factories
    Public Class FreshIconsOnboardingViewModelFactory
        Implements IFreshIconsOnboardingViewModelFactory

        Private ReadOnly _eventDispatcher As IEventDispatcher
        Private ReadOnly _part1ElementToHighlight As IHighlightableElement
        Private ReadOnly _part2ElementToHighlight As IHighlightableElement
        Private ReadOnly _part3ElementToHighlight As IHighlightableElement

        ''' <summary>
        ''' Stores the arguments as given, without checks, so a Nothing element is handed to the
        ''' view model unchanged.
        ''' </summary>
        Public Sub New(ByVal eventDispatcher As IEventDispatcher, ByVal part1ElementToHighlight As IHighlightableElement, ByVal part2ElementToHighlight As IHighlightableElement, ByVal part3ElementToHighlight As IHighlightableElement)
            _eventDispatcher = eventDispatcher
            _part1ElementToHighlight = part1ElementToHighlight
            _part2ElementToHighlight = part2ElementToHighlight
            _part3ElementToHighlight = part3ElementToHighlight
        End Sub

        Public Function CreatePart1() As IFreshIconsOnboardingViewModel Implements IFreshIconsOnboardingViewModelFactory.CreatePart1
            Return New FreshIconsPart1ViewModel(_eventDispatcher, _part1ElementToHighlight)
        End Function

        Public Function CreatePart2() As IFreshIconsOnboardingViewModel Implements IFreshIconsOnboardingViewModelFactory.CreatePart2
            Return New FreshIconsPart2ViewModel(_eventDispatcher, _part2ElementToHighlight)
        End Function

        ''' <summary>
        ''' No dispatcher is passed here, so this part cannot raise an event through it.
        ''' </summary>
        Public Function CreatePart3() As IFreshIconsOnboardingViewModel Implements IFreshIconsOnboardingViewModelFactory.CreatePart3
            Return New FreshIconsPart3ViewModel(_part3ElementToHighlight)
        End Function
    End Class
End Namespace
