Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.Methods

Namespace PowerPoint.TemplateWizard.Apis
    ''' <summary>
    ''' A configured web service, reached through its methods by route name.
    ''' </summary>
    Public Interface IApi
        ReadOnly Property ApiMethodsPerRoute As Dictionary(Of String, IApiMethod)
    End Interface
End Namespace
