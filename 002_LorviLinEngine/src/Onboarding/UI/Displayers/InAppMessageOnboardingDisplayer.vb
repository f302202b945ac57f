' Shows an onboarding as an in-app message built from a view model, and records the onboarding as
' shown only when the message was actually displayed.
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.ViewModel
Imports LorviLin.Engine.Onboarding.ViewModel.Factories

Namespace Onboarding.UI.Displayers
    Public Class InAppMessageOnboardingDisplayer
        Implements IOnboardingDisplayer

        Private ReadOnly _inAppMessageDisplayer As IInAppMessageDisplayer
        Private ReadOnly _onboardingWindowViewModelFactory As IOnboardingWindowViewModelFactory

        Public Sub New(inAppMessageDisplayer As IInAppMessageDisplayer, onboardingWindowViewModelFactory As IOnboardingWindowViewModelFactory)
            Me._inAppMessageDisplayer = inAppMessageDisplayer
            Me._onboardingWindowViewModelFactory = onboardingWindowViewModelFactory
        End Sub

        Public Sub Display(onboarding As IOnboarding) Implements IOnboardingDisplayer.Display
            ' When the displayer cannot show anything, the method exits before MarkAsShown. The
            ' onboarding therefore stays pending and can be offered again later.
            If Not _inAppMessageDisplayer.CanDisplay Then Exit Sub
            Me._inAppMessageDisplayer.Display(_onboardingWindowViewModelFactory.Create(onboarding))
            ' Marking happens after Display, so the onboarding is recorded only once the message
            ' has been handed over.
            Call onboarding.MarkAsShown()
        End Sub
    End Class
End Namespace
