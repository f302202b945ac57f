' Tracks the Excel link contextual menu onboarding through the shown-onboarding service under a
' fixed key, and carries the element to highlight that the caller passes into the constructor.
Imports LorviLin.Engine.Onboarding.Infra
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.Domain.Onboardings.PowerPoint
    Public Class ExcelLinkContextualMenuOnboarding
        Implements IOnboarding

        Private Const FeatureName As String = "ExcelLinkContextualMenuOnboarding"

        ''' <summary>
        ''' Set once in the constructor and exposed read-only for callers; HasToBeShown and
        ''' MarkAsShown do not use it.
        ''' </summary>
        Public ReadOnly Property TableStylesContextualMenuWindow As IHighlightableElement

        Private ReadOnly _shownOnboardingService As IShownOnboardingService

        Public Sub New(shownOnboardingService As IShownOnboardingService, tableStylesContextualMenuWindow As IHighlightableElement)
            _shownOnboardingService = shownOnboardingService
            Me.TableStylesContextualMenuWindow = tableStylesContextualMenuWindow
        End Sub

        Public Function HasToBeShown() As Boolean Implements IOnboarding.HasToBeShown
            Return _shownOnboardingService.HasToBeShown(FeatureName)
        End Function

        Public Sub MarkAsShown() Implements IOnboarding.MarkAsShown
            _shownOnboardingService.MarkAsShown(FeatureName)
        End Sub
    End Class
End Namespace
