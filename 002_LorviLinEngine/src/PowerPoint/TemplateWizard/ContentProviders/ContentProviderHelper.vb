' Starts an asynchronous refresh of the item lists of wizard fields that have a content provider.
' StartContentProvidersUpdate takes one snapshot of every field's current value keyed by id, then
' starts one update per list field without awaiting any of them, so it returns before the lists
' are filled. Each update reports through the field's Update object: UpdateFailed on an exception,
' then IsLoaded once the provider call ends.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders

    Public Class ContentProviderHelper

        Friend Shared Sub StartContentProvidersUpdate(fieldsWithList As List(Of IWizardFieldWithList), allFields As List(Of IWizardField))
            ' All updates started below share this snapshot, so value changes made afterwards are
            ' not seen; ToDictionary throws on duplicate field ids.
            Dim wizardFieldValuesById As Dictionary(Of String, String) = allFields.ToDictionary(Function(f) f.Id, Function(f) f.Value)

            Log.Info($"Template Wizard: updating lists for {fieldsWithList.Count} wizard field(s)")
            fieldsWithList.ForEach(Sub(field) UpdateWizardFieldItemsAsync(field, wizardFieldValuesById).FireAndForget())
        End Sub

        Private Shared Async Function UpdateWizardFieldItemsAsync([field] As IWizardFieldWithList, wizardFieldValuesById As Dictionary(Of String, String)) As Task
            Dim contentProvider = CType([field].ContentProvider, IContentProvider)
            ' A field without a provider is skipped and gets no IsLoaded.
            If contentProvider Is Nothing Then
                Return
            End If

            Try
                Await contentProvider.UpdateWizardFieldItemsAsync(wizardFieldValuesById)
            Catch e As TemplateWizardException
                [field].Update.RaiseUpdateFailed()
                Log.Error($"Template Wizard: {e.Message}")
            Catch e As Exception
                [field].Update.RaiseUpdateFailed()
                Log.Error($"Template Wizard: failed to contact API for request {contentProvider}", e)
            Finally
                [field].Update.RaiseIsLoaded()
            End Try
        End Function

    End Class

End Namespace
