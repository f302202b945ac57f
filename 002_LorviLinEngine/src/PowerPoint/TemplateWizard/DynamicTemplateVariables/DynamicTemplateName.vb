' Computes a template name by aggregating the wizard's field values through the configured inputs
' and passing the result to a variable computation. The constructor fixes both; each call to
' GetTemplateNameAsync aggregates again from the supplied dictionary, and this class caches
' nothing between calls.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables

Namespace PowerPoint.TemplateWizard.DynamicTemplateVariables
    Public Class DynamicTemplateName
        Private ReadOnly Property Inputs As IEnumerable(Of Input)

        Private ReadOnly Property TemplateNameComputation As IVariableComputation

        Sub New(templateNameComputation As IVariableComputation,
                inputs As IEnumerable(Of Input))

            Me.Inputs = inputs
            Me.TemplateNameComputation = templateNameComputation
        End Sub

        Public Async Function GetTemplateNameAsync(fieldValuesById As Dictionary(Of String, String)) As Task(Of String)

            Dim variableComputation As IVariableComputation = Me.TemplateNameComputation

            ' The aggregation must be awaited first, because GetResult takes the finished
            ' InputValues rather than a pending task.
            Dim wizardValues As InputValues =
                    Await Input.GetAggregatedValuesAsync(Me.Inputs, fieldValuesById)

            Return variableComputation.GetResult(wizardValues)
        End Function
    End Class
End Namespace
