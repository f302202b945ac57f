Imports System.ComponentModel
Imports System.Windows.Input

Namespace SearchBar
    ''' <summary>
    ''' The feature search bar: typing filters the features, Enter or a double click runs the
    ''' selected one (else the first), Escape closes it. It closes once a feature has run.
    ''' </summary>
    Partial Public Class SearchBarWindow

        Private ReadOnly Property ViewModel As SearchBarViewModel
            Get
                Return DirectCast(DataContext, SearchBarViewModel)
            End Get
        End Property

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub OnDataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
            AddHandler ViewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
        End Sub

        Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = NameOf(SearchBarViewModel.ShouldBeClosed) AndAlso ViewModel.ShouldBeClosed Then Close()
        End Sub

        Private Sub OnPreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
            If e.Key = Key.Escape Then
                Close()
                e.Handled = True
            ElseIf e.Key = Key.Enter Then
                ExecuteSelectedFeature()
                e.Handled = True
            End If
        End Sub

        Private Sub ResultsList_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
            ExecuteSelectedFeature()
        End Sub

        Private Sub ExecuteSelectedFeature()
            Dim feature As Object = If(ResultsList.SelectedItem, ViewModel.SearchResults.FirstOrDefault())
            If feature IsNot Nothing Then ViewModel.ExecuteFeature.Execute(feature)
        End Sub

    End Class
End Namespace
