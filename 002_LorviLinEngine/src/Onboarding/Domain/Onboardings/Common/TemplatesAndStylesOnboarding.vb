' Reports whether the templates and styles presentation is still pending from a single
' system-state flag and clears it when marked shown; unlike the licensed onboardings here, no
' license check applies.
Imports LorviLin.Engine.Config.LocalSettings

Namespace Onboarding.Domain.Onboardings.Common
    Public Class TemplatesAndStylesOnboarding
        Implements IOnboarding

        Private ReadOnly _systemState As ISystemState

        Public Sub New(systemState As ISystemState)
            _systemState = systemState
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _systemState.HasTemplatesAndStylesYetToBePresented
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _systemState.HasTemplatesAndStylesYetToBePresented = False
        End Sub
    End Class
End Namespace
