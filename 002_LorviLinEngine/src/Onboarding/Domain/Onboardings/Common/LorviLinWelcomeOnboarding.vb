' Gates the welcome onboarding on a system-state flag and the license check, and clears that flag
' once the onboarding has been shown, so later HasToBeShown calls return False.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Onboarding.ViewModel.LorviLinWelcome
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Common
    Public Class LorviLinWelcomeOnboarding
        Implements IOnboarding

        Private ReadOnly _systemState As ISystemState
        Private ReadOnly _featureManager As IFeatureManager

        Public Sub New(systemState As ISystemState, featureManager As IFeatureManager)
            _systemState = systemState
            _featureManager = featureManager
        End Sub


        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' AndAlso short-circuits, so the license is only queried while the welcome flag is
            ' still set; without an activated license the welcome stays pending.
            Return _systemState.HasWelcomeOnboardingYetToBeShown AndAlso _featureManager.HasLicenseAndIsActivated()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _systemState.HasWelcomeOnboardingYetToBeShown = False
        End Sub
    End Class
End Namespace
