' Maps each onboarding domain object to the view model that renders it in the in-app message
' window. Create switches on the exact runtime type of its argument, so a subclass of a listed
' type does not match its base's case and falls through to the exception. Fresh-icons steps are
' delegated to the injected fresh-icons factory, and the other view models are built directly. The
' shared event dispatcher goes only to constructors that take it; in each listed three-part flow
' that means parts 1 and 2, never part 3.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.Common
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.Excel
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.PowerPoint
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.Word
Imports LorviLin.Engine.Onboarding.ViewModel.Factories
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.ViewModel
Public Class OnboardingWindowViewModelFactory
    Implements IOnboardingWindowViewModelFactory

    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _freshIconsOnboardingViewModelFactory As IFreshIconsOnboardingViewModelFactory

    Public Sub New(eventDispatcher As IEventDispatcher, freshIconsOnboardingViewModelFactory As IFreshIconsOnboardingViewModelFactory)
        _eventDispatcher = eventDispatcher
        _freshIconsOnboardingViewModelFactory = freshIconsOnboardingViewModelFactory
    End Sub

    Public Function Create(onboarding As IOnboarding) As IInAppMessageViewModel Implements IOnboardingWindowViewModelFactory.Create
        ' A Nothing argument fails here with NullReferenceException before any case is tried.
        ' Select Case compares the Type objects with =, so if the same type were listed twice,
        ' only the first entry could ever run.
        Select Case onboarding.[GetType]()
            Case GetType(ExcelLinkContextualMenuOnboarding)
                ' This is the only case that passes the domain object on, cast to its concrete
                ' type; the matched case guarantees the DirectCast succeeds.
                Return New PowerPoint.ExcelLinkContextualMenu.ExcelLinkContextualMenuOnboardingViewModel(DirectCast(onboarding, ExcelLinkContextualMenuOnboarding))
            Case GetType(FreshIconsOnboardingPart1)
                ' No onboarding data is forwarded for fresh-icons steps; the injected factory
                ' builds each part on its own.
                Return _freshIconsOnboardingViewModelFactory.CreatePart1()
            Case GetType(FreshIconsOnboardingPart2)
                Return _freshIconsOnboardingViewModelFactory.CreatePart2()
            Case GetType(FreshIconsOnboardingPart3)
                Return _freshIconsOnboardingViewModelFactory.CreatePart3()
            Case GetType(PowerPointGeneralOnboardingPart1)
                Return New PowerPoint.General.PowerPointGeneralOnboardingPart1ViewModel(_eventDispatcher)
            Case GetType(PowerPointGeneralOnboardingPart2)
                Return New PowerPoint.General.PowerPointGeneralOnboardingPart2DiscoveryViewModel(_eventDispatcher)
            Case GetType(PowerPointGeneralOnboardingPart3)
                Return New PowerPoint.General.PowerPointGeneralOnboardingPart3ViewModel()
            Case GetType(ExcelGeneralOnboardingPart1)
                Return New Excel.General.ExcelGeneralOnboardingPart1ViewModel(_eventDispatcher)
            Case GetType(ExcelGeneralOnboardingPart2)
                Return New Excel.General.ExcelGeneralOnboardingPart2ViewModel(_eventDispatcher)
            Case GetType(ExcelGeneralOnboardingPart3)
                Return New Excel.General.ExcelGeneralOnboardingPart3ViewModel()
            Case GetType(ExcelLinkEvolutionPart1)
                Return New Excel.LinkEvolution.ExcelLinkEvolutionPart1DiscoveryViewModel(_eventDispatcher)
            Case GetType(ExcelLinkEvolutionPart2)
                Return New Excel.LinkEvolution.ExcelLinkEvolutionPart2DiscoveryViewModel(_eventDispatcher)
            Case GetType(ExcelLinkEvolutionPart3)
                Return New Excel.LinkEvolution.ExcelLinkEvolutionPart3DiscoveryViewModel()
            Case GetType(WordGeneralOnboardingPart1)
                Return New Word.General.WordGeneralOnboardingPart1ViewModel(_eventDispatcher)
            Case GetType(WordGeneralOnboardingPart2)
                Return New Word.General.WordGeneralOnboardingPart2ViewModel(_eventDispatcher)
            Case GetType(WordGeneralOnboardingPart3)
                Return New Word.General.WordGeneralOnboardingPart3ViewModel()
            Case GetType(TableStyleOnboarding)
                Return New PowerPoint.TableStyleOnboardingDiscoveryWindowViewModel()
            Case GetType(SlideConverterOnboarding)
                Return New PowerPoint.SlideConverterOnboardingViewModel()
            Case GetType(AgendaCustomizationOnboarding)
                Return New PowerPoint.AgendaCustomizationOnboardingDiscoveryWindowViewModel()
            Case GetType(TemplatesAndStylesOnboarding)
                Return New PowerPoint.TemplatesAndStylesOnboardingDiscoveryWindowViewModel()
            ' Footnote types are written with their namespace path because none of the Imports
            ' above covers Domain.Onboardings.PowerPoint.Footnotes.
            Case GetType(Domain.Onboardings.PowerPoint.Footnotes.FootnoteInsertionOnBoarding)
                Return New PowerPoint.Footnotes.FootnoteInsertionOnBoardingWindowViewModel(_eventDispatcher)
            Case GetType(Domain.Onboardings.PowerPoint.Footnotes.FootnotesRefreshOnBoarding)
                Return New PowerPoint.Footnotes.FootnotesRefreshOnBoardingWindowViewModel()
            Case GetType(Domain.Onboardings.PowerPoint.Footnotes.FootnotesCustomizationOnBoarding)
                Return New PowerPoint.Footnotes.FootnotesCustomizationOnBoardingWindowViewModel()
            Case GetType(CustomShapesOnboarding)
                Return New PowerPoint.CustomShapesOnboardingViewModel()
            ' An onboarding type with no case here makes Create throw ArgumentException, with the
            ' parameter name as its message.
            Case Else
                Throw New ArgumentException(NameOf(onboarding))
        End Select
    End Function
End Class
End Namespace
