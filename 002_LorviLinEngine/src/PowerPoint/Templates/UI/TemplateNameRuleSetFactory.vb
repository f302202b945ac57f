' Builds text validation rule sets for template names. A candidate name is checked with the
' injected name validator and must be unique, ignoring case, among the short names of templates in
' all given repositories. The template's current name is excluded so that keeping it stays valid.
Imports LorviLin.Common.Language
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools.UI.Validation
Namespace PowerPoint.Templates.UI
Public Class TemplateNameRuleSetFactory
    Private ReadOnly _templateRepositories As List(Of ITemplateRepository)
    Private ReadOnly _templateNameValidator As INameValidator

    Public Sub New(templateNameValidator As INameValidator, templateRepositories As List(Of ITemplateRepository))
        _templateRepositories = templateRepositories
        _templateNameValidator = templateNameValidator
    End Sub

    Public Function CreateRuleSet(templateOldName As String) As ITextValidationRuleSet
        Dim templates = _templateRepositories.SelectMany(Function(repository) repository.GetAllTemplates()) _
            .Where(Function(t) t.ShortName <> templateOldName)
        Dim allExistingTemplatesNames As List(Of String) = templates.Select(Function(t) t.ShortName).ToList()

        Return TextValidationRuleSet.CreateItemNameValidationRuleSet(_templateNameValidator, allExistingTemplatesNames, Messages.PowerPoint.TemplateManager.TemplateNameAlreadyExists, ItemIsUnique.Options.IgnoreCase)
    End Function

End Class
End Namespace
