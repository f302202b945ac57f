Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace LibraryV2.UI.Pane.Views.ContentSources
    ''' <summary>
    ''' The details of a content item (its picture and metadata), shown over its view model in the
    ''' plainest working form.
    ''' </summary>
    Public Class ContentItemDetailsPopup
        Inherits WindowBase

        Public Sub New(viewModel As ContentItemDetailsPopupViewModel)
            DataContext = viewModel
            SizeToContent = SizeToContent.WidthAndHeight
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            Content = New ContentControl With {.Content = viewModel}
        End Sub
    End Class
End Namespace
