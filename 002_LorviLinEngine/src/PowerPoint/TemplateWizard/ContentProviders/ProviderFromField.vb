' Passes the current value of one user input through as the value for the requested input id. When
' filtering applies and the field is marked ignored, the value is an empty string instead.
' Subclasses replace only GetInputValuesWithoutFilterAsync, so the ignore check in
' GetInputValuesAsync always runs first. This provider has no list items and nothing to refresh.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Class ProviderFromField
        Implements IContentProvider

        Friend ReadOnly Property Field As IUserInput
        Protected ReadOnly _filterApplication As WizardFieldFilterApplication

        ''' <summary>
        ''' Filtering is on unless the caller opts out.
        ''' </summary>
        Public Sub New(field As IUserInput, Optional filterApplication As WizardFieldFilterApplication = WizardFieldFilterApplication.ApplyFilter)
            Me.Field = field
            _filterApplication = filterApplication
        End Sub

        Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
            Return Nothing
        End Function

        Public Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
            ' This check comes before the overridable call, so an override never runs for an
            ' ignored field while filtering is on.
            If _filterApplication = WizardFieldFilterApplication.ApplyFilter AndAlso Field.Ignored Then
                ' The id is kept, with an empty string rather than being left out of the result.
                Return Task.FromResult(New InputValues From {{inputId, ""}})
            End If

            Return GetInputValuesWithoutFilterAsync(inputId)
        End Function

        Protected Overridable Function GetInputValuesWithoutFilterAsync(inputId As String) As Task(Of InputValues)
            ' Field.Value is read at call time, so the result reflects the latest user input.
            Dim values As New InputValues From {{inputId, Field.Value}}
            Return Task.FromResult(values)
        End Function

        Public Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
            Return Task.FromResult(Of Object)(Nothing)
        End Function

    End Class
End Namespace
