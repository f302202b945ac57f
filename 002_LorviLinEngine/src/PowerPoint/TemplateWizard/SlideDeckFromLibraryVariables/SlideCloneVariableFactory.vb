' Builds SlideCloneVariable objects from configuration DTOs. Each DTO gets a clones provider from
' the content-provider factory and a generate condition derived from its DoNotGenerateIf entry,
' looked up among the wizard user inputs by id. The built list then goes through VariableValidator
' keyed on Id, and only what FilterVariables returns is kept. A null DTO list yields an empty
' list.
Imports LorviLin.Common

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Public Class SlideCloneVariableFactory

    Private ReadOnly _slideCloneDtos As List(Of SlideCloneVariableDTO)
    Private ReadOnly _contentProviderFactory As ContentProviders.IContentProviderFactory
    Private ReadOnly _wizardFieldsPerId As Dictionary(Of String, WizardFields.IUserInput)

    Public Sub New(slideCloneDtos As List(Of SlideCloneVariableDTO), contentProviderFactory As ContentProviders.IContentProviderFactory, wizardFieldsPerId As Dictionary(Of String, WizardFields.IUserInput))
        _slideCloneDtos = slideCloneDtos
        _contentProviderFactory = contentProviderFactory
        _wizardFieldsPerId = wizardFieldsPerId
    End Sub

    Public Function CreateSlideCloneVariables() As List(Of PresentationGeneration.SlideEdition.SlideCloneVariable)
        Dim result As New List(Of PresentationGeneration.SlideEdition.SlideCloneVariable)
        If Me._slideCloneDtos Is Nothing Then
            Logging.Log.Info("Template Wizard: no slideCloneVariables have been found in the configuration file")
            Return result
        End If
        Dim slideCloneVariables = Me._slideCloneDtos.Select(AddressOf Me.CreateSlideCloneVariable).ToList()
        ' The logged count is taken after filtering, so it can differ from the number of
        ' configuration entries.
        Dim variableValidator As New TextVariables.VariableValidator(Of PresentationGeneration.SlideEdition.SlideCloneVariable)(slideCloneVariables, Function(scv) scv.Id)
        result = variableValidator.FilterVariables()
        Logging.Log.Info($"Template Wizard Configuration: {result.Count} slide clone variable(s) found")
        Return result
    End Function

    Private Function CreateSlideCloneVariable(dto As SlideCloneVariableDTO) As PresentationGeneration.SlideEdition.SlideCloneVariable
        Dim generateCondition = Me.CreateGenerateCondition(dto.DoNotGenerateIf, dto.Id)
        Return New PresentationGeneration.SlideEdition.SlideCloneVariable(dto.Id, _contentProviderFactory.BuildClonesProvider(dto.ContentProvider), dto.MaxClones, dto.ClonesPerSlide, generateCondition)
    End Function

    Private Function CreateGenerateCondition(doNotGenerateDto As UserInputWithValueDTO, slideCloneId As String) As PresentationGeneration.SlideEdition.ICondition
        ' With no DoNotGenerateIf entry, the slide clone has no restriction.
        If doNotGenerateDto Is Nothing Then Return New PresentationGeneration.SlideEdition.ConditionAlwaysSatisfied()

        Dim inputId = doNotGenerateDto.InputId
        ' An unknown input id is logged and the condition falls back to always satisfied, so the
        ' slide clone is still generated rather than the configuration failing.
        If _wizardFieldsPerId.ContainsKey(inputId) = False Then
            Logging.Log.Error($"Template Wizard: no user input named {inputId} found for slide clone {slideCloneId}")
            Return New PresentationGeneration.SlideEdition.ConditionAlwaysSatisfied()
        End If
        Dim input = _wizardFieldsPerId(inputId)
        ' The UserInputCondition on the configured value is wrapped in ReverseCondition, so the
        ' generate condition holds exactly where the input condition does not.
        Return New PresentationGeneration.SlideEdition.ReverseCondition(New PresentationGeneration.SlideEdition.UserInputCondition(input, doNotGenerateDto.Value))
    End Function

End Class
End Namespace
