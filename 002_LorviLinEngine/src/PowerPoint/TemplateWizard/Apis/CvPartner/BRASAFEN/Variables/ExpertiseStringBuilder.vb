Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    ''' <summary>
    ''' One line per skill category, in the order met: "category: skill, skill".
    ''' </summary>
    Public Class ExpertiseStringBuilder
        Inherits StringVariableBuilder

        Public Overloads Function Build(skills As Skill(), preferedLanguage As String) As String
            Dim lines = If(skills, {}).
                GroupBy(Function(skill) If(skill.Category?.ToString(preferedLanguage), String.Empty)).
                Select(Function(category)
                           Dim names = String.Join(", ", category.Select(Function(skill) skill.Name.ToString(preferedLanguage)).Where(Function(name) Not String.IsNullOrEmpty(name)))
                           Return If(String.IsNullOrEmpty(category.Key), names, $"{category.Key}: {names}")
                       End Function)
            Return Build(lines)
        End Function
    End Class
End Namespace
