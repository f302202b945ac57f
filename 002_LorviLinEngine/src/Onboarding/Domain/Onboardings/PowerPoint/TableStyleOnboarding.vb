' Reports whether the table styles presentation is still pending from a single system-state flag
' and clears it when marked shown, with no license or presentation condition.
Imports LorviLin.Engine.Config.LocalSettings

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class TableStyleOnboarding
        Implements IOnboarding

        Private ReadOnly _systemState As ISystemState

        Public Sub New(systemState As ISystemState)
            _systemState = systemState
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _systemState.HasTableStylesYetToBePresented
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _systemState.HasTableStylesYetToBePresented = False
        End Sub
    End Class
End Namespace
