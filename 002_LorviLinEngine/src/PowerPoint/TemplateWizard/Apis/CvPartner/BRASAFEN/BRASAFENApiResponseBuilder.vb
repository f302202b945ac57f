' Converts a BrasafenCv into an ItemMembersValueByName by handing it, with a preferred language
' and filter data, to the injected variables builder and converting the resulting
' BRASAFENVariables.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN
    Public Class BRASAFENApiResponseBuilder
        Private ReadOnly _brasafenVariablesBuilder As BRASAFENVariablesBuilder

        Public Sub New(brasafenVariablesBuilder As BRASAFENVariablesBuilder)
            _brasafenVariablesBuilder = brasafenVariablesBuilder
        End Sub

        Public Function BuildApiResponse(cv As BrasafenCv, preferedLanguage As String,
                                         cvFilterData As CvFilterData) As ItemMembersValueByName
            ' The language and filter arguments are passed straight to the variables builder,
            ' which does all the work of building the variables.
            Dim brasafenVariables As BRASAFENVariables = _brasafenVariablesBuilder.Build(cv, preferedLanguage, cvFilterData)
            Return brasafenVariables.ToItemMembersValueByName()
        End Function
    End Class
End Namespace
