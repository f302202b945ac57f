' Builds a list of ItemMembersValueByName from wizard field values by id, and flags whether line
' breaks come already formatted.
Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Interface IClonesProvider
        Function GetClonesAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of List(Of ItemMembersValueByName))
        ReadOnly Property LineBreaksAlreadyFormatted As Boolean
    End Interface
End Namespace
