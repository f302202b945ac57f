' Builds wizard inputs from DTOs, each pairing an Id and member list with a content provider made
' by the factory. CreateFromDtos is deferred, so each enumeration of its result builds new
' providers. GetAggregatedValuesAsync starts every provider request before awaiting any of them.
' It then merges all returned pairs into one case-insensitive InputValues.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Inputs
    Public Class Input

        Public ReadOnly Property Id As String
        Protected ReadOnly Property Members As List(Of String)
        Private ReadOnly Property ContentProvider As IContentProvider

        Public Shared Function CreateFromDtos(dtos As List(Of InputDTO), contentProviderFactory As ContentProviderFactory) _
            As IEnumerable(Of Input)
            Return dtos _
                .Select(
                    Function(inputDTO)
                        Dim contentProvider = contentProviderFactory.Build(inputDTO.ContentProvider)
                        Return New Input(inputDTO, contentProvider)
                    End Function)
        End Function

        Protected Sub New(dto As InputDTO, contentProvider As IContentProvider)
            _Id = dto.Id
            ' Members is optional in the JSON and may arrive as Nothing, so it is replaced with an
            ' empty list before being passed to providers.
            _Members = If(dto.Members, New List(Of String))
            _ContentProvider = contentProvider
        End Sub

        ''' <summary>
        ''' Loads values simultaneously on differents content providers
        ''' Aggregates them by Id
        ''' </summary>
        Public Shared Async Function GetAggregatedValuesAsync(inputs As IEnumerable(Of Input), fieldValues As Dictionary(Of String, String)) As Task(Of InputValues)
            ' Load values simultaneously on differents content providers 
            Dim tasks As Task(Of InputValues)() = inputs _
                    .Select(Function(input) input.GetInputValuesAsync(fieldValues)) _
                    .ToArray()

            ' Wait completion
            Dim inputValues As InputValues() = Await Task.WhenAll(tasks)

            ' Aggregate by id
            Dim inputValuesById As Dictionary(Of String, String) = inputValues _
                    .SelectMany(Function(dict) dict) _
                    .ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)

            ' If two providers return the same key, ToDictionary throws an ArgumentException. Keys
            ' that differ only in case pass ToDictionary but then collide in the case-insensitive
            ' InputValues copy.
            Return New InputValues(inputValuesById)
        End Function

        Private Async Function GetInputValuesAsync(fieldValuesById As Dictionary(Of String, String)) As Task(Of InputValues)
            Return Await _ContentProvider.GetInputValuesAsync(fieldValuesById, Id, Members)
        End Function

    End Class
End Namespace
