' Information window that takes its content from an InformationViewModel and looks up the named
' icon in its own resources. A shared helper shows a simple warning dialog with an OK button.
Imports System.Windows
Imports LorviLin.Common

Namespace Tools.LorviLinTheme.Windows.Information
    Partial Public Class InformationWindow
        Inherits WpfWindow
        Public Property InformationIcon As FrameworkElement

        Friend Sub New(viewModel As InformationViewModel)
            DataContext = viewModel
            InitializeComponent()
            If viewModel.BodyIconName IsNot Nothing Then
                ' The lookup happens after InitializeComponent so the XAML resources exist. A
                ' resource that is not a FrameworkElement makes DirectCast throw.
                InformationIcon = DirectCast(Resources(viewModel.BodyIconName), FrameworkElement)
            End If
        End Sub

        Friend Shared Sub DisplayWarningWindow(bodyText As String, Optional windowTitle As String = Nothing)
            ' No icon, no checkbox and the warning style are set, and the title falls back to the
            ' view model default when it is Nothing.
            Dim vm As New InformationViewModel(bodyText, Nothing, [Common].Language.Messages.Common2.Ok, showCheckBox:=False, isWarning:=True, windowTitle:=windowTitle)
            Dim win As New InformationWindow(vm)
            win.SaferShowDialogWithOwner(Nothing)
        End Sub
    End Class
End Namespace
