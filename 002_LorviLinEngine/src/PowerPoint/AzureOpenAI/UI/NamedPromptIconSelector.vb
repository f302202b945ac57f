' Chooses the icon template for a prompt entry in the pane from the generator type of its view
' model. The six template properties are assigned by whoever declares the selector, and
' SelectTemplate maps each ContentGeneratorTypes value to one of them.
Imports System.Windows
Imports System.Windows.Controls

Namespace PowerPoint.AzureOpenAI.UI
Public Class NamedPromptIconSelector
    Inherits DataTemplateSelector
    Public Property SummarizeIconDataTemplate As DataTemplate
    Public Property TranslateIconDataTemplate As DataTemplate
    Public Property FindFactualErrorsIconDataTemplate As DataTemplate
    Public Property FixTyposIconDataTemplate As DataTemplate
    Public Property FindTyposIconDataTemplate As DataTemplate
    Public Property CustomRequestIconDataTemplate As DataTemplate


    ''' <summary>
    ''' A null item, or one that does not implement IAiContentGeneratorViewModel, gets Nothing, so
    ''' no icon template is applied.
    ''' </summary>
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        If item Is Nothing Then
            Return Nothing
        End If
        Dim generatorViewModel As IAiContentGeneratorViewModel = TryCast(item, IAiContentGeneratorViewModel)
        If generatorViewModel Is Nothing Then
            Return Nothing
        End If

        Select Case generatorViewModel.Type
            Case ContentGeneratorTypes.Summarize
                Return SummarizeIconDataTemplate
            Case ContentGeneratorTypes.Translate
                Return TranslateIconDataTemplate
            Case ContentGeneratorTypes.FindFactualErrors
                Return FindFactualErrorsIconDataTemplate
            Case ContentGeneratorTypes.FixTypos
                Return FixTyposIconDataTemplate
            Case ContentGeneratorTypes.FindTypos
                Return FindTyposIconDataTemplate
            Case ContentGeneratorTypes.CustomRequest
                Return CustomRequestIconDataTemplate
            ' A type value not listed above gets the same icon as CustomRequest instead of no
            ' template.
            Case Else
                Return CustomRequestIconDataTemplate
        End Select
    End Function
End Class
End Namespace
