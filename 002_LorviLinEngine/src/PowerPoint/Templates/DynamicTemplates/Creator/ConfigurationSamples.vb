' Builds starter configuration objects that give a new dynamic template a filled-in skeleton to
' edit. Each call returns fresh instances. The wizard field and the basic selector share one id
' constant, so the selector's input and its correspondence row refer to the sample field. The
' empty content provider sets the provider type to Empty and holds one placeholder parameter. The
' empty computation sets the correspondence-table logic with no rows.
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.DynamicTemplateVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.Templates.DynamicTemplates.Creator
    Public Class ConfigurationSamples
        ''' <summary>
        ''' Shared id that links the sample wizard field, the selector input and the selector's
        ''' correspondence row.
        ''' </summary>
        Const SampleFieldId As String = "SampleField"

        Public Shared Function CreateSampleWizardField() As WizardFieldDTO
            Dim wizardFieldDTO As WizardFieldDTO = New WizardFieldDTO() With {
                .Id = SampleFieldId,
                .Label = "Sample Field",
                .ControlType = ControlTypes.TextBox
            }
            Return wizardFieldDTO
        End Function

        Public Shared Function CreateEmptyContentProvider() As ContentProviderDTO
            ' The single text parameter is a readable placeholder for the user to overwrite.
            Return New ContentProviderDTO() With {.ProviderType = ContentProviderTypes.Empty, .Parameters = New List(Of String)({"Content Provider to be replaced"})}
        End Function

        Public Shared Function CreateEmptyVariableComputation() As VariableComputationDTO
            ' The parameter list starts empty, so the computation has no correspondence rows until
            ' the user adds them.
            Return New VariableComputationDTO() With {.LogicType = VariableComputationTypes.SelectFromCorrespondanceTable, .Parameters = New List(Of Dictionary(Of String, String))()}
        End Function

        Public Shared Function CreateBasicTemplateSelector() As DynamicTemplateSelectorDTO
            Dim textVariableDTO As InputDTO = New InputDTO() With {
                .Id = SampleFieldId,
                .ContentProvider = ConfigurationSamples.CreateEmptyContentProvider()
            }
            Dim variableComputationDTO As VariableComputationDTO = New VariableComputationDTO() With {.LogicType = VariableComputationTypes.SelectFromCorrespondanceTable}
            ' One correspondence row: the sample input's column holds "*" and the "Result" column
            ' holds "Content".
            variableComputationDTO.Parameters = New List(Of Dictionary(Of String, String))({New Dictionary(Of String, String) From {{SampleFieldId, "*"}, {"Result", "Content"}}})
            Dim dynamicTemplateSelectorDTO As DynamicTemplateSelectorDTO = New DynamicTemplateSelectorDTO() With {
                .Inputs = New List(Of InputDTO)({textVariableDTO}),
                .Logic = variableComputationDTO
            }
            Return dynamicTemplateSelectorDTO
        End Function
    End Class
End Namespace
