Imports System.ComponentModel
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.UI
    ''' <summary>
    ''' The window closes itself once its view model asks to, when the work starts.
    ''' </summary>
    Public Class PublishSlidesWindow
        Friend Sub New(viewModel As PublishSlidesWindowViewModel)
            DataContext = viewModel
            InitializeComponent()
            AddHandler viewModel.PropertyChanged,
                Sub(sender As Object, e As PropertyChangedEventArgs)
                    If e.PropertyName = NameOf(viewModel.CloseWindow) AndAlso viewModel.CloseWindow Then Close()
                End Sub
        End Sub
    End Class
End Namespace
