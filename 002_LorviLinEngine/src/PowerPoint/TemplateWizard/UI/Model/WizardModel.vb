' Holds the wizard's fields and template name. The constructor stores the given sequence without
' enumerating it, so a lazy query is evaluated again on each read of Fields.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.Model
    Public Class WizardModel
        Public Sub New(fields As IEnumerable(Of IWizardField), name As String)
            Me.Fields = fields
            Me.TemplateName = name
        End Sub

        Public Property Fields As IEnumerable(Of IWizardField)

        Public Property TemplateName As String
    End Class
End Namespace
