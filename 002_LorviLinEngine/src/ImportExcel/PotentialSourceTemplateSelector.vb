' Chooses the WPF template for each potential-source entry by asking the entry whether it is a
' file.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace ImportExcel
    Public Class PotentialSourceTemplateSelector
        Inherits DataTemplateSelector

        Public Property WorkbookDataTemplate As DataTemplate

        Public Property LinkDataTemplate As DataTemplate

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim viewModel = TryCast(item, PotentialSourceViewModelBase)
            Dim potentialSourceString = NameOf(PotentialSourceViewModelBase)

            If viewModel Is Nothing Then
                ' In the XAML designer, an item that is not an entry falls back to the link
                ' template instead of throwing.
                If DesignerProperties.GetIsInDesignMode(container) Then
                    Return LinkDataTemplate
                End If

                ' At run time, any other item, including Nothing, is logged and then stops
                ' template selection with a bare Exception.
                Log.Error($"Can not select a template for an object that is not a {potentialSourceString}")
                Throw New Exception
            ElseIf viewModel.IsFile Then
                Return WorkbookDataTemplate
            Else
                Return LinkDataTemplate
            End If
        End Function
    End Class
End Namespace
