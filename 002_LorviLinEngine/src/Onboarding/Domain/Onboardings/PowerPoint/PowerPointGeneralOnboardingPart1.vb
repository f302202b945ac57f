' Gates the PowerPoint general onboarding on the PowerPoint-specific pending flag in system state
' together with the license check, and clears only that flag on MarkAsShown.
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class PowerPointGeneralOnboardingPart1
        Implements IOnboarding

        Private ReadOnly _systemState As ISystemState
        Private ReadOnly _featureManager As IFeatureManager

        Public Sub New(systemState As ISystemState, featureManager As IFeatureManager)
            _systemState = systemState
            _featureManager = featureManager
        End Sub


        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' Flag False skips the license query; flag True with no activated license gives False
            ' and leaves the onboarding pending.
            Return _systemState.HasOnboardingYetToBeShownInPowerPoint AndAlso _featureManager.HasLicenseAndIsActivated()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _systemState.HasOnboardingYetToBeShownInPowerPoint = False
        End Sub
    End Class
End Namespace
