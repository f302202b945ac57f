' Looks up the language value for a language code in a correspondence table built from a variable
' computation's parameters, and exposes "int" as a default language constant.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables

Namespace PowerPoint.TemplateWizard.Apis.CvPartner
    Public Class LanguageCorrespondance
        Inherits CorrespondanceTable

        Public Const DefaultLanguage As String = "int"

        Public Sub New(dto As VariableComputationDTO, owner As String)
            ' A missing DTO gives an empty parameter list instead of passing Nothing to the base
            ' table.
            MyBase.New(If(dto Is Nothing, New List(Of Dictionary(Of String, String)), dto.Parameters), owner)
        End Sub

        Public Function GetCVPartnerLanguage(languageCode As String) As String
            ' The lookup uses a single criterion named "Language" whose value is the given code.
            Return GetResult(New Dictionary(Of String, String) From {
                 {"Language", languageCode}
                })
        End Function
    End Class
End Namespace
