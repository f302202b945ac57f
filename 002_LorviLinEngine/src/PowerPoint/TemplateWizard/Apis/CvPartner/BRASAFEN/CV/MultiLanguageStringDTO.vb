Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    ''' <summary>
    ''' A CV text as the CV service sends it: one text per language code, "int" holding the
    ''' international one.
    ''' </summary>
    <Serializable>
    Public Class MultiLanguageStringDTO
        Inherits Dictionary(Of String, String)
    End Class
End Namespace
