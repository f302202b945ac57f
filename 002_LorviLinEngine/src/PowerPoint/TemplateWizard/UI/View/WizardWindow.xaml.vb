' Code-behind for the wizard dialog. It uses the given view model as DataContext. Create sets
' DialogResult, which closes a dialog shown modally, only when ValidateInputs succeeds. Pressing
' the mouse on the window clears keyboard focus.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel
Imports System.Windows.Controls
Imports LorviLin.Common.Language

Namespace PowerPoint.TemplateWizard.UI.View
    Partial Public Class WizardWindow
        Inherits Tools.LorviLinTheme.Windows.WpfWindow

        Public Sub New(wizardViewModel As WizardViewModel)

            ' ActionName raises no change notification, so it is set before InitializeComponent
            ' builds the view.
            ActionName = Messages.TemplateWizard.Create
            Me.DataContext = wizardViewModel

            ' Cet appel est requis par le concepteur.
            InitializeComponent()
        End Sub

        Public Property ActionName As String

        Private Sub CreateButton_OnClick(sender As Object, e As Windows.RoutedEventArgs)
            Dim wizardViewModel = CType(Me.DataContext, WizardViewModel)
            ' When validation fails, DialogResult stays unset and the window remains open.
            If wizardViewModel.ValidateInputs() Then Me.DialogResult = True
        End Sub

        Private Sub WizardWindow_OnMouseDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
            System.Windows.Input.Keyboard.ClearFocus()
        End Sub
    End Class
End Namespace
