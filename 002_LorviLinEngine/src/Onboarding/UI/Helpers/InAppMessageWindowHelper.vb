' Computes where the onboarding window should sit horizontally so that the middle of its logo
' column lines up with the horizontal centre of the highlighted element. When that would push the
' window past the main window's right edge, less a 5-unit margin, the window is shifted left so
' the logo column ends up at its right side. It returns the chosen left coordinate together with
' the display direction.
Imports System.Windows

Namespace Onboarding.UI.Helpers

    Public Class InAppMessageWindowHelper
        Private ReadOnly _windowRectangleService As IWindowRectangleService

        Const MinimumMarginWithMainWindowRectangle = 5

        Public Sub New(windowRectangleService As IWindowRectangleService)
            _windowRectangleService = windowRectangleService
        End Sub

        Public Function GetPositionAndDisplayDirection(onboardingWindowWidth As Double, highlightedElementBounds As Rect, lorvilinLogoColumnWidth As Double) As (Double, DisplayDirection)
            Dim mainRectangle = _windowRectangleService.GetMainWindowRectangle()

            ' The largest left coordinate at which the whole window still fits inside the main
            ' window with the margin.
            Dim rightOnboardingWindowBoundary As Double = mainRectangle.Right - onboardingWindowWidth - MinimumMarginWithMainWindowRectangle

            Dim lorviLinLogoColumnMiddle = lorvilinLogoColumnWidth / 2
            ' Example: element Left 400, Width 40, logo column 30 gives 400 + 20 - 15 = 405.
            Dim leftOnboardingWindowPosition = highlightedElementBounds.Left + highlightedElementBounds.Width / 2 - lorviLinLogoColumnMiddle

            If leftOnboardingWindowPosition > rightOnboardingWindowBoundary Then
                ' Continuing the example with window width 300 and main right 500, the boundary is
                ' 195, so 405 becomes 405 - 270 = 135. The window spans 135 to 435, and the logo
                ' column's middle at 420 stays on the element's centre.
                leftOnboardingWindowPosition -= onboardingWindowWidth - lorvilinLogoColumnWidth
                Return (leftOnboardingWindowPosition, DisplayDirection.Left)
            End If

            Return (leftOnboardingWindowPosition, DisplayDirection.Right)
        End Function

        Public Function GetMainWindowRectangle() As Drawing.RectangleF
            Return _windowRectangleService.GetMainWindowRectangle()
        End Function
    End Class

End Namespace
