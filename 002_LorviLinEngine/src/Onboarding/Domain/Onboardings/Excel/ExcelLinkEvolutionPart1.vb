' Decides whether the link-evolution presentation is due from a system-state flag plus the license
' check, and clears the flag when MarkAsShown is called.
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.Domain.Onboardings.Excel
    Public Class ExcelLinkEvolutionPart1
        Implements IOnboarding

        Private ReadOnly _systemState As ISystemState
        Private ReadOnly _featureManager As IFeatureManager

        Public Sub New(systemState As ISystemState, featureManager As IFeatureManager)
            _systemState = systemState
            _featureManager = featureManager
        End Sub


        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            ' Flag False means the license is never queried; flag True with no activated license
            ' gives False and the flag remains set for a later check.
            Return _systemState.HasLinkEvolutionYetToBePresented AndAlso _featureManager.HasLicenseAndIsActivated()
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _systemState.HasLinkEvolutionYetToBePresented = False
        End Sub
    End Class
End Namespace
