' Shows an in-app message by opening a new InAppMessageWindow for the given view model with the
' shared window helper. Display is reported as possible only when
' LicensingSystem.HasLicenseAndIsActivated(False) returns True.
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.Onboarding.UI.View
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.Tools.Licensing

Namespace Onboarding.UI.Displayers

    Public Class InAppMessageDisplayer
        Implements IInAppMessageDisplayer

        Private ReadOnly _inAppMessageWindowHelper As InAppMessageWindowHelper

        Public Sub New(inAppMessageWindowHelper As InAppMessageWindowHelper)
            _inAppMessageWindowHelper = inAppMessageWindowHelper
        End Sub

        Public Sub Display(viewModel As IInAppMessageViewModel) Implements IInAppMessageDisplayer.Display
            ' The window's own Show may still skip displaying it when the highlighted element lies
            ' past the main window's right edge.
            Dim messageWindow As New InAppMessageWindow(viewModel, _inAppMessageWindowHelper)
            messageWindow.Show()
        End Sub

        Public Function CanDisplay() As Boolean Implements IInAppMessageDisplayer.CanDisplay
            Return LicensingSystem.HasLicenseAndIsActivated(False)
        End Function

    End Class
End Namespace
