' Hosts the add-from-folder dialog; the view model becomes DataContext before InitializeComponent,
' so XAML bindings resolve against it once loaded.
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList.Views
    Public Class AddFromFolderWindow
        Inherits WpfWindow
        Public Sub New(viewModel As DynamicTemplateFromFolderViewModel)
            DataContext = viewModel
            InitializeComponent()
        End Sub
    End Class
End Namespace
