' Contract for a string that is read back for a preferred language and tested for a full or
' partial match against a given value.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Interface IMultiLanguageString
        Function ToString(preferedLanguage As String) As String
        Function MatchesInOneLanguage(value As String) As Boolean
        Function PartiallyMatchesInOneLanguage(value As String) As Boolean
    End Interface
End Namespace
