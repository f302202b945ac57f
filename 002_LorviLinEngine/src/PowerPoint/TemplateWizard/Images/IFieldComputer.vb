' Computes one field string asynchronously from an ItemMembersValueByName record.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Images
    Public Interface IFieldComputer
        Function ComputeFieldAsync(value As ItemMembersValueByName) As Task(Of String)
    End Interface
End Namespace
