' Turns one CV into a BRASAFENVariables instance. Build reads each field from the CV, taking
' multilingual values in the preferred language and using the injected string builders for the
' composite fields: education with certifications, filtered experience, expertise, languages, and
' the summaries used as background. It then replaces each empty result with the localized
' missing-data message before calling the constructor. The same cvFilterData steers both the
' experience selection and the background text.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class BRASAFENVariablesBuilder
        Private ReadOnly _educationStringBuilder As EducationStringBuilder
        Private ReadOnly _experienceStringBuilder As ExperienceStringBuilder
        Private ReadOnly _summaryOfQualificationsStringBuilder As SummaryOfQualificationsStringBuilder
        Private ReadOnly _expertiseStringBuilder As ExpertiseStringBuilder
        Private ReadOnly _languageStringBuilder As LanguageStringBuilder

        Public Sub New(educationStringBuilder As EducationStringBuilder, experienceStringBuilder As ExperienceStringBuilder, summaryOfQualificationsStringBuilder As SummaryOfQualificationsStringBuilder, expertiseStringBuilder As ExpertiseStringBuilder, languageStringBuilder As LanguageStringBuilder)
            _educationStringBuilder = educationStringBuilder
            _experienceStringBuilder = experienceStringBuilder
            _summaryOfQualificationsStringBuilder = summaryOfQualificationsStringBuilder
            _expertiseStringBuilder = expertiseStringBuilder
            _languageStringBuilder = languageStringBuilder
        End Sub

        Public Function Build(cv As BrasafenCv, preferedLanguage As String, cvFilterData As CvFilterData) As BRASAFENVariables
            Dim fullName As String = cv.Name.ToString(preferedLanguage)
            Dim photo As String = cv.ImageLocalPath
            Dim education As String = _educationStringBuilder.Build(cv.Educations, cv.Certifications, preferedLanguage)
            Dim experience As String = _experienceStringBuilder.Build(cv.ProjectExperiences, preferedLanguage, cvFilterData)
            Dim expertise As String = _expertiseStringBuilder.Build(cv.Skills, preferedLanguage)
            Dim position As String = cv.Title.ToString(preferedLanguage)
            Dim bu As String = cv.Bu.ToString(preferedLanguage)
            Dim department As String = cv.Department
            Dim phone As String = cv.Telephone
            Dim landline As String = cv.Landline
            Dim email As String = cv.Email
            Dim languages As String = _languageStringBuilder.Build(cv.Languages, preferedLanguage)
            Dim background As String = _summaryOfQualificationsStringBuilder.Build(cv.Summaries, preferedLanguage, cvFilterData)

            ' Full name and photo are the only values not passed through FlagMissingData, so an
            ' empty name or image path reaches the result as is; the other eleven values are
            ' flagged.
            FlagMissingData(education)
            FlagMissingData(experience)
            FlagMissingData(expertise)
            FlagMissingData(position)
            FlagMissingData(bu)
            FlagMissingData(department)
            FlagMissingData(phone)
            FlagMissingData(landline)
            FlagMissingData(email)
            FlagMissingData(languages)
            FlagMissingData(background)

            ' Arguments follow the constructor's own order (position first, full name sixth), not
            ' the order in which the values were computed above.
            Return New BRASAFENVariables(position,
                           expertise,
                           experience,
                           education,
                           photo,
                           fullName,
                           bu,
                           department,
                           phone,
                           landline,
                           email,
                           languages,
                           background)
        End Function

        ''' <summary>
        ''' ByRef lets the caller's local be replaced in place. For example, an email of Nothing or
        ''' "" becomes the missing-data message, while any non-empty text, even whitespace, is kept
        ''' unchanged.
        ''' </summary>
        Private Shared Sub FlagMissingData(ByRef data As String)
            If String.IsNullOrEmpty(data) Then
                data = Common.Language.Messages.TemplateWizard.MissingDataInCVPartner
            End If
        End Sub
    End Class
End Namespace
