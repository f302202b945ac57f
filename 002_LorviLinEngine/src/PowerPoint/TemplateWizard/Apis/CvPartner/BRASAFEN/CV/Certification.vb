' Holds one certification as three multi-language texts (name, organiser and description). All
' three are fixed at construction because the properties are read-only.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Public Class Certification

#Region "Properties"

    Public ReadOnly Property Name As IMultiLanguageString

    Public ReadOnly Property Organiser As IMultiLanguageString

    Public ReadOnly Property Description As IMultiLanguageString

#End Region

#Region "Constructors & destructors"

    Public Sub New(name As IMultiLanguageString,
                   organiser As IMultiLanguageString,
                   description As IMultiLanguageString)
        ' Read-only auto-properties have no setter, so the constructor writes their underscore
        ' backing fields directly.
        _Name = name
        _Organiser = organiser
        _Description = description
    End Sub

#End Region

End Class
End Namespace
