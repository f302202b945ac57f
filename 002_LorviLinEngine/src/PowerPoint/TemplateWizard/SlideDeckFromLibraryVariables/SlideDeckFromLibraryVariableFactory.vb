' Turns slide-deck-from-library configuration DTOs into SlideDeckFromLibraryVariable objects. Each
' gets a CorrespondanceTable built from its Logic.Parameters rows, plus inputs created from its
' Inputs entries. The results are filtered through VariableValidator keyed on Id. A null DTO list
' yields an empty list.
Imports LorviLin.Common

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Public Class SlideDeckFromLibraryVariableFactory
    Private ReadOnly _slideDtos As List(Of SlideDeckFromLibraryVariableDTO)
    Private ReadOnly _contentProviderFactory As ContentProviders.ContentProviderFactory

    Public Sub New(slideDtos As List(Of SlideDeckFromLibraryVariableDTO), contentProviderFactory As ContentProviders.ContentProviderFactory)
        _slideDtos = slideDtos
        _contentProviderFactory = contentProviderFactory
    End Sub

    Public Function CreateSlideDeckFromLibraryVariables() As List(Of SlideDeckFromLibraryVariable)
        If Me._slideDtos Is Nothing Then
            Logging.Log.Info("Template Wizard: no slideDeckFromLibraryVariables have been found in the configuration file")
            Return New List(Of SlideDeckFromLibraryVariable)
        End If
        Dim variables = Me._slideDtos.Select(AddressOf Me.CreateSlideDeckFromLibraryVariable).ToList()

        Dim variableValidator As New TextVariables.VariableValidator(Of SlideDeckFromLibraryVariable)(variables, Function(scv) scv.Id)
        Dim result = variableValidator.FilterVariables()
        Logging.Log.Info($"Template Wizard Configuration: {result.Count} slide from library variable(s) found")
        Return result
    End Function

    Private Function CreateSlideDeckFromLibraryVariable(dto As SlideDeckFromLibraryVariableDTO) As SlideDeckFromLibraryVariable
        ' The owner label only appears in the table's log and exception messages; an id of "intro"
        ' yields "intro slides from library".
        Dim table = New CorrespondanceTable(dto.Logic.Parameters, $"{dto.Id} slides from library")
        Return New SlideDeckFromLibraryVariable(dto, table, Inputs.Input.CreateFromDtos(dto.Inputs, _contentProviderFactory))
    End Function
End Class
End Namespace
