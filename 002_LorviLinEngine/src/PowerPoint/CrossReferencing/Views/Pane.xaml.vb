' Builds the cross-referencing pane view, rejecting a missing view model before loading the XAML
' and setting it as DataContext.
Imports System.Windows.Controls
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels

Namespace PowerPoint.CrossReferencing.Views
    Partial Public Class Pane

        Public Sub New(paneViewModel As PaneViewModel)
            If paneViewModel Is Nothing Then Throw New ArgumentNullException(NameOf(paneViewModel))

            Me.InitializeComponent()

            Me.DataContext = paneViewModel
        End Sub

    End Class
End Namespace
