Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    ''' <summary>
    ''' One line per degree ("degree, school"), then one per certification ("name, organiser").
    ''' </summary>
    Public Class EducationStringBuilder
        Inherits StringVariableBuilder

        Public Overloads Function Build(educations As Education(), certifications As Certification(), preferedLanguage As String) As String
            Dim educationLines = If(educations, {}).Select(Function(education) JoinTexts(", ", preferedLanguage, education.Degree, education.School))
            Dim certificationLines = If(certifications, {}).Select(Function(certification) JoinTexts(", ", preferedLanguage, certification.Name, certification.Organiser))
            Return Build(educationLines.Concat(certificationLines))
        End Function
    End Class
End Namespace
