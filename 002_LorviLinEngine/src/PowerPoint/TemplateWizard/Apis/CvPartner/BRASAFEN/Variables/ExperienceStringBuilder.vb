' Produces the experience text: the filter picks and orders project experiences, and each chosen
' one contributes its name in the preferred language on its own line.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class ExperienceStringBuilder
        Inherits StringVariableBuilder

        Private ReadOnly _experienceFilter As IExperienceFilter

        Public Sub New(experienceFilter As IExperienceFilter)
            _experienceFilter = experienceFilter
        End Sub

        Public Function Build(projectExperiences() As ProjectExperience, preferedLanguage As String, cvFilterData As CvFilterData) As String
            Dim strLines = From experience In _experienceFilter.FilterAndSortExperiences(projectExperiences, cvFilterData) Select experience.Name.ToString(preferedLanguage)

            ' An empty selection gives an empty string, which the variables builder then replaces
            ' with the missing-data message.
            Return String.Join(Environment.NewLine, strLines)
        End Function
    End Class
End Namespace
