' Dialog bound to the wizard-fields editor view model. When CloseOk is raised, DialogResult is set
' to True, which closes the window when it was shown with ShowDialog.
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.DynamicTemplates.Creator.Views
    Public Class WizardFieldsEditor
        Inherits WpfWindow
        Public Sub New(viewModel As WizardFieldsEditorViewModel)
            DataContext = viewModel

            AddHandler viewModel.CloseOk, Sub()
                                              DialogResult = True
                                          End Sub

            InitializeComponent()
        End Sub
    End Class
End Namespace
