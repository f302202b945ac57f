Imports System.Windows
Imports LorviLin.Common.Extensions

Namespace Tools.LorviLinTheme.Windows.EmptyWaitWindow
    Public Class EmptyWaitWindow
        Private ReadOnly _viewModel As EmptyWaitWindowViewModel

        ''' <summary>
        ''' The window closes itself when the view model reports that the action finished.
        ''' </summary>
        Public Sub New(viewModel As EmptyWaitWindowViewModel)
            ' Cet appel est requis pour le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
            _viewModel = viewModel
            AddHandler viewModel.ActionFinished, AddressOf Close
        End Sub

        ''' <summary>
        ''' The action starts only once the window is loaded, so it cannot finish before the window
        ''' is shown.
        ''' </summary>
        Private Sub EmptyWaitWindow_OnLoaded(sender As Object, e As RoutedEventArgs)
            _viewModel.InvokeAction().FireAndForget(Nothing)
        End Sub
    End Class
End Namespace
