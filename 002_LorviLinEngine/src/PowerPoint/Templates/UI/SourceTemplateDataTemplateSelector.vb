' Picks the XAML data template for a MoveTemplateViewModel: the preselected layout when a source
' template is already selected, and the choose layout when none is.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI

Namespace PowerPoint.Templates.UI
Public Class SourceTemplateDataTemplateSelector : Inherits DataTemplateSelector

    Public Property PreselectedTemplateDataTemplate As DataTemplate

    Public Property ChooseTemplateDataTemplate As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        ' A Nothing item gets no template. Any other item that is not a MoveTemplateViewModel
        ' makes DirectCast throw InvalidCastException.
        If item Is Nothing Then
            Return Nothing
        End If

        Dim moveTemplateViewModel = DirectCast(item, MoveTemplateViewModel)

        Return If(moveTemplateViewModel.SelectedTemplate IsNot Nothing,
                  PreselectedTemplateDataTemplate,
                  ChooseTemplateDataTemplate)
    End Function
End Class
End Namespace
