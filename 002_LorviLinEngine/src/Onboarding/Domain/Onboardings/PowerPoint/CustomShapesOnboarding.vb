' Delegates both the pending check and the shown record for the custom shapes onboarding to the
' shown-onboarding service under one fixed feature name, with no license or presentation
' condition.
Imports LorviLin.Engine.Onboarding.Infra

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class CustomShapesOnboarding
        Implements IOnboarding

        ''' <summary>
        ''' Same key for query and record; the two calls stay paired only while they share it.
        ''' </summary>
        Private Const FeatureName As String = "CustomShapes"

        Private ReadOnly _shownOnboardingService As IShownOnboardingService

        Public Sub New(shownOnboardingService As IShownOnboardingService)
            _shownOnboardingService = shownOnboardingService
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _shownOnboardingService.HasToBeShown(FeatureName)
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(FeatureName)
        End Sub

    End Class
End Namespace
