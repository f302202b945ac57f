' Builds the list of shape-from-library variables from configuration DTOs. Each DTO becomes a
' variable that gets its shape id from a CorrespondanceTable over the DTO's logic parameters. Its
' inputs are created through the shared content provider factory. The converted list then goes
' through a VariableValidator keyed on each variable's Id, and only what FilterVariables returns
' is logged and handed back.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables

Namespace PowerPoint.TemplateWizard.ShapeFromLibraryVariables

Public Class ShapeFromLibraryVariableFactory

  Private ReadOnly _shapeDtos As List(Of ShapeFromLibraryVariableDTO)
  Private ReadOnly _contentProviderFactory As ContentProviderFactory

  Public Sub New(shapeDtos As List(Of ShapeFromLibraryVariableDTO), contentProviderFactory As ContentProviderFactory)
    _shapeDtos = shapeDtos
    _contentProviderFactory = contentProviderFactory
  End Sub

  Public Function CreateShapeFromLibraryVariables() As List(Of ShapeFromLibraryVariable)
    ' A missing DTO list gives an empty list rather than Nothing, so callers can iterate the
    ' result without a null check.
    If _shapeDtos Is Nothing Then
      Log.Info("Template Wizard: no shapeFromLibraryVariables have been found in the configuration file")
      Return New List(Of ShapeFromLibraryVariable)
    End If

    ' Every DTO is converted first, so the validator sees the complete set of variables and their
    ' Ids at once.
    Dim shapeFromLibraryVariables = _shapeDtos.Select(AddressOf CreateShapeFromLibraryVariable).ToList()
    Dim validator = New VariableValidator(Of ShapeFromLibraryVariable)(shapeFromLibraryVariables, Function(scv) scv.Id)

    Dim result = validator.FilterVariables()
    Log.Info($"Template Wizard Configuration: {result.Count} shape from library variable(s) found")

    Return result
  End Function

  Private Function CreateShapeFromLibraryVariable(dto As ShapeFromLibraryVariableDTO) As ShapeFromLibraryVariable
    ' The table's label is the DTO id followed by " shapes from library".
    Dim shapeCorrespondanceTable = New CorrespondanceTable(dto.Logic.Parameters, $"{dto.Id} shapes from library")
    Return New ShapeFromLibraryVariable(dto, shapeCorrespondanceTable, Input.CreateFromDtos(dto.Inputs, _contentProviderFactory))
  End Function

End Class

End Namespace
