' Holds one person's CV for the template wizard as a read-only record. Titles, names and the
' business-unit text are multilingual values, and contact details are plain strings. Project
' experiences, educations, skills, summaries, certifications and languages are arrays. The
' constructor sets every property once, and nothing changes them afterwards.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Class BrasafenCv
        Public ReadOnly Property Bu As IMultiLanguageString
        Public ReadOnly Property Title As IMultiLanguageString
        Public ReadOnly Property Name As IMultiLanguageString
        Public ReadOnly Property ImageLocalPath As String

        Public ReadOnly Property ProjectExperiences As ProjectExperience()
        Public ReadOnly Property Educations As Education()
        Public ReadOnly Property Skills As Skill()

        Public ReadOnly Property Summaries As SummaryOfQualifications()

        Public ReadOnly Property Certifications As Certification()

        Public ReadOnly Property Department As String
        Public ReadOnly Property Telephone As String
        Public ReadOnly Property Landline As String
        Public ReadOnly Property Email As String

        Public ReadOnly Property Languages As Language()

        ''' <summary>
        ''' The parameter order differs from the property order: bu comes seventh, after skills, so
        ''' positional callers must follow this signature. Nothing is checked for Nothing, and each
        ''' array is kept as the same reference the caller passed in.
        ''' </summary>
        Public Sub New(title As IMultiLanguageString, name As IMultiLanguageString, imageLocalPath As String, projectExperiences As ProjectExperience(), educations As Education(), skills As Skill(), bu As IMultiLanguageString, summaries As SummaryOfQualifications(), certifications As Certification(), department As String, telephone As String, landline As String, email As String, languages As Language())
            _Title = title
            _Name = name
            _ImageLocalPath = imageLocalPath
            _ProjectExperiences = projectExperiences
            _Educations = educations
            _Skills = skills
            _Bu = bu
            _Summaries = summaries
            _Certifications = certifications
            _Department = department
            _Telephone = telephone
            _Landline = landline
            _Email = email
            _Languages = languages
        End Sub
    End Class
End Namespace
