' Presents the welcome onboarding in its own window with the owner set, then records the
' onboarding as shown.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.ViewModel

Namespace Onboarding.UI.Displayers
    Public Class WelcomeMessageOnboardingDisplayer
        Implements IOnboardingDisplayer

        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        Public Sub Display(onboarding As IOnboarding) Implements IOnboardingDisplayer.Display
            Dim welcomeWindowViewModel As New LorviLin.Engine.Onboarding.ViewModel.WelcomeWindowViewModel(_eventDispatcher)
            Dim welcomeWindow As New WelcomeWindow(welcomeWindowViewModel)
            ' There is no availability check here, unlike the in-app path. MarkAsShown runs as
            ' soon as this call returns.
            Call welcomeWindow.SaferShowDialogWithOwner()
            Call onboarding.MarkAsShown()
        End Sub
    End Class
End Namespace
