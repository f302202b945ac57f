Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    ''' <summary>
    ''' One line per language: "language (level)", or the language alone without a level.
    ''' </summary>
    Public Class LanguageStringBuilder
        Inherits StringVariableBuilder

        Public Overloads Function Build(languages As CV.Language(), preferedLanguage As String) As String
            Dim lines = If(languages, {}).Select(Function(language)
                                                    Dim name = language.Name.ToString(preferedLanguage)
                                                    Dim level = language.ProficiencyLevel?.ToString(preferedLanguage)
                                                    Return If(String.IsNullOrEmpty(level), name, $"{name} ({level})")
                                                End Function)
            Return Build(lines)
        End Function
    End Class
End Namespace
