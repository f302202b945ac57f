Imports System.ComponentModel

Namespace ImportExcel.UpdateAll
    ''' <summary>The update-all dialog: its view model decides, through ShouldBeClosed, when it closes.</summary>
    Public Class UpdateAllWindow

        Friend Sub New(viewModel As UpdateAllViewModel)
            DataContext = viewModel
            AddHandler viewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
            InitializeComponent()
        End Sub

        Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = NameOf(UpdateAllViewModel.ShouldBeClosed) AndAlso DirectCast(sender, UpdateAllViewModel).ShouldBeClosed Then Close()
        End Sub
    End Class
End Namespace
