' Hosts the publish view. The view model becomes the DataContext before InitializeComponent, so
' XAML bindings resolve against it as they are built.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI.Publish
    Public Class PublishTemplatesAndStylesWindow
        Inherits WpfWindow

        Public Sub New(publishTemplatesAndStylesWindowViewModel As PublishTemplatesAndStylesWindowViewModel)
            DataContext = publishTemplatesAndStylesWindowViewModel
            InitializeComponent()
        End Sub
    End Class
End Namespace
