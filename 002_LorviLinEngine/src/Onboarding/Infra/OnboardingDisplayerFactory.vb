' Chooses how an onboarding is presented by its runtime type, using a modal welcome window or an
' in-app message. The factory holds the shared dependencies and passes each displayer only what it
' needs.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.Domain.Onboardings.Common
Imports LorviLin.Engine.Onboarding.UI.Displayers
Imports LorviLin.Engine.Onboarding.ViewModel.Factories

Namespace Onboarding.Infra
Public Class OnboardingDisplayerFactory
        Implements IOnboardingDisplayerFactory

        ''' <summary>
        ''' Passed only to WelcomeMessageOnboardingDisplayer, which gives it to the welcome window's
        ''' view model.
        ''' </summary>
        Private ReadOnly _eventDispatcher As IEventDispatcher
        ''' <summary>
        ''' This field and the next are used only by InAppMessageOnboardingDisplayer.
        ''' </summary>
        Private ReadOnly _onboardingWindowViewModelFactory As IOnboardingWindowViewModelFactory
        Private ReadOnly _inAppMessageDisplayer As IInAppMessageDisplayer

        Public Sub New(eventDispatcher As IEventDispatcher, onboardingWindowViewModelFactory As IOnboardingWindowViewModelFactory, inAppMessageDisplayer As IInAppMessageDisplayer)
            _eventDispatcher = eventDispatcher
            Me._onboardingWindowViewModelFactory = onboardingWindowViewModelFactory
            Me._inAppMessageDisplayer = inAppMessageDisplayer
        End Sub

        Public Function GetFor(onboarding As IOnboarding) As IOnboardingDisplayer Implements IOnboardingDisplayerFactory.GetFor
            ' Only LorviLinWelcomeOnboarding gets the welcome window. Every other type, including
            ' Nothing, goes to the in-app message displayer. A new displayer is built on each
            ' call.
            Return If(TypeOf onboarding Is LorviLinWelcomeOnboarding, New WelcomeMessageOnboardingDisplayer(_eventDispatcher), New InAppMessageOnboardingDisplayer(_inAppMessageDisplayer, Me._onboardingWindowViewModelFactory))
        End Function
    End Class
End Namespace
