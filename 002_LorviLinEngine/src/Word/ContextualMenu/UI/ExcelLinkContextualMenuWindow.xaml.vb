Imports System.ComponentModel
Imports LorviLin.Engine.Word.ContextualMenu.ExcelLink

Namespace Word.ContextualMenu.UI
    ''' <summary>
    ''' The pop-up shown by the pasted element: link it to Excel, or close. It closes itself once
    ''' its view model says it should.
    ''' </summary>
    Public Class ExcelLinkContextualMenuWindow
        Public Sub New(viewModel As ExcelLinkContextualMenuViewModel)
            InitializeComponent()
            DataContext = viewModel
            AddHandler viewModel.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs)
                                                      If e.PropertyName = NameOf(viewModel.ShouldBeClosed) AndAlso viewModel.ShouldBeClosed Then Close()
                                                  End Sub
        End Sub
    End Class
End Namespace
