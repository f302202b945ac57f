' Turns one ContentProviderDTO into either a general IContentProvider or an IClonesProvider,
' depending on which method is called.
Namespace PowerPoint.TemplateWizard.ContentProviders

    Public Interface IContentProviderFactory
        Function Build(dto As ContentProviderDTO) As IContentProvider
        Function BuildClonesProvider(dto As ContentProviderDTO) As IClonesProvider
    End Interface
End Namespace
