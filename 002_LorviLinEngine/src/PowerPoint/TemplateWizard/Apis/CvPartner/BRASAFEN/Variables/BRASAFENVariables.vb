' Holds the thirteen text values that describe one team member and hands them out as a
' name-to-value collection for filling template items. Values are set only through the constructor
' and read only through ToItemMembersValueByName, so that method is the single way the data leaves
' the object. CreateEmptyButName gives a variant where every value except the full name is an
' empty string.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class BRASAFENVariables
        Private ReadOnly Property TeamMemberFullname As String
        Private ReadOnly Property TeamMemberPhoto As String
        Private ReadOnly Property TeamMemberEducation As String
        Private ReadOnly Property TeamMemberExperience As String
        Private ReadOnly Property TeamMemberExpertise As String
        Private ReadOnly Property TeamMemberPosition As String
        Private ReadOnly Property TeamMemberBU As String
        Private ReadOnly Property TeamMemberDepartment As String
        Private ReadOnly Property TeamMemberPhone As String
        Private ReadOnly Property TeamMemberLandline As String
        Private ReadOnly Property TeamMemberEmail As String
        Private ReadOnly Property TeamMemberLanguages As String
        Private ReadOnly Property TeamMemberBackground As String

        ''' <summary>
        ''' Parameters run in a different order from the property declarations, starting with
        ''' position, expertise, experience, education and photo. Callers passing arguments by
        ''' position must follow this signature, not the property list.
        ''' </summary>
        Public Sub New(position As String,
                       expertise As String,
                       experience As String,
                       education As String,
                       photo As String,
                       fullname As String,
                       bu As String,
                       department As String,
                       phone As String,
                       landline As String,
                       email As String,
                       languages As String,
                       background As String)
            TeamMemberPosition = position
            TeamMemberExpertise = expertise
            TeamMemberExperience = experience
            TeamMemberEducation = education
            TeamMemberPhoto = photo
            TeamMemberFullname = fullname
            TeamMemberBU = bu
            TeamMemberDepartment = department
            TeamMemberPhone = phone
            TeamMemberLandline = landline
            TeamMemberEmail = email
            TeamMemberLanguages = languages
            TeamMemberBackground = background
        End Sub

        ''' <summary>
        ''' Each key is a string literal equal to its property name, so renaming a property does not
        ''' rename its key; any lookup by these keys must change together with both.
        ''' </summary>
        Public Function ToItemMembersValueByName() As ItemMembersValueByName
            Return New ItemMembersValueByName From {
                {"TeamMemberFullname", TeamMemberFullname},
                {"TeamMemberPhoto", TeamMemberPhoto},
                {"TeamMemberEducation", TeamMemberEducation},
                {"TeamMemberExperience", TeamMemberExperience},
                {"TeamMemberExpertise", TeamMemberExpertise},
                {"TeamMemberPosition", TeamMemberPosition},
                {"TeamMemberBU", TeamMemberBU},
                {"TeamMemberDepartment", TeamMemberDepartment},
                {"TeamMemberPhone", TeamMemberPhone},
                {"TeamMemberLandline", TeamMemberLandline},
                {"TeamMemberEmail", TeamMemberEmail},
                {"TeamMemberLanguages", TeamMemberLanguages},
                {"TeamMemberBackground", TeamMemberBackground}
            }
        End Function

        ''' <summary>
        ''' Blank fields here are plain empty strings, unlike BRASAFENVariablesBuilder.Build, which
        ''' swaps empty values for the missing-data message, so only the full name carries text in
        ''' the result.
        ''' </summary>
        Public Shared Function CreateEmptyButName(fullName As String) As BRASAFENVariables
            Return New BRASAFENVariables(String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    fullName,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    String.Empty)
        End Function
    End Class
End Namespace
