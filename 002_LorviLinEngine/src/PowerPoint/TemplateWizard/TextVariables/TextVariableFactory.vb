' Turns the configured text-variable DTOs into TextVariable objects, pairing each with a content
' provider that the factory builds from that DTO's own provider settings. The whole list then goes
' through a VariableValidator keyed on Id, and only the variables it keeps are logged and
' returned. A missing DTO list yields an empty result rather than an error.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.TextVariables
    Public Class TextVariableFactory
        Public Sub New(
            textVariablesDto As List(Of InputDTO), contentProviderFactory As ContentProviderFactory)

            _textVariablesDto = textVariablesDto
            _contentProviderFactory = contentProviderFactory
        End Sub

        Public Function CreateTextVariables() As List(Of TextVariable)
            ' Nothing means no textVariables section was configured. An empty list skips this
            ' branch and simply produces zero variables.
            If _textVariablesDto Is Nothing Then
                Log.Info("Template Wizard: no textVariables have been found in the configuration file")
                Return New List(Of TextVariable)()
            End If

            Dim textVariables = _textVariablesDto.Select(
                Function(textVariableDTO)
                    Dim contentProvider = _contentProviderFactory.Build(textVariableDTO.ContentProvider)
                    Return New TextVariable(textVariableDTO, contentProvider)
                End Function
            ).ToList()
            ' Validation runs after every content provider has been built, so providers are
            ' created even for variables the validator drops.
            Dim validator = New VariableValidator(Of TextVariable)(textVariables, Function(tv) tv.Id)
            Dim filteredTextVariables = validator.FilterVariables()

            ' The logged count is taken after filtering, not from the raw DTO list.
            Log.Info($"Template Wizard Configuration: {filteredTextVariables.Count} text variable(s) found")

            Return filteredTextVariables
        End Function

        Private ReadOnly _textVariablesDto As List(Of InputDTO)
        Private ReadOnly _contentProviderFactory As ContentProviderFactory
    End Class
End Namespace
