Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.Model
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.View
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard
    ''' <summary>
    ''' Shows a dynamic template's wizard, built from its configuration, to collect the user's input.
    ''' </summary>
    Public Class WizardController
        Private ReadOnly _configuration As Configuration
        Private ReadOnly _template As IDynamicTemplateForInsertion

        Public Sub New(configuration As Configuration, template As IDynamicTemplateForInsertion)
            _configuration = configuration
            _template = template
        End Sub

        Public Function DisplayTemplateWizard() As Boolean
            Dim dto = _configuration.Dto
            Dim fields = If(dto.WizardFields, New List(Of WizardFieldDTO)()).
                Select(Function(f) CType(New WizardField(f), IWizardField)).ToList()
            Dim title = If(dto.WizardTitle, _template.TemplateName)
            Dim window = New WizardWindow(New WizardViewModel(New WizardModel(fields, title)))
            Dim accepted = window.ShowDialog() = True
            Log.Info($"Template wizard {title} {If(accepted, "validated", "cancelled")}")
            Return accepted
        End Function
    End Class
End Namespace
