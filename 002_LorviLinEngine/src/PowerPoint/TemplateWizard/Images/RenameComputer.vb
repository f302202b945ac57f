' Returns the configured member's value unchanged, wrapped in an already completed task, as the
' computed field.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Images
    Public Class RenameComputer
        Inherits FromSingleFieldComputerBase

        Public Sub New(parameters As Dictionary(Of String, String))
            MyBase.New(parameters)
        End Sub

        Public Overrides Function ComputeFieldAsync(values As ItemMembersValueByName) As Task(Of String)
            Return Task.FromResult(GetFieldValue(values))
        End Function
    End Class
End Namespace
