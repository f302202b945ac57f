' Pairs a language name with a proficiency level, both as multi-language texts that the
' constructor sets once and that cannot change afterwards.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Public Class Language

#Region "Properties"

    Public ReadOnly Property Name As IMultiLanguageString

    Public ReadOnly Property ProficiencyLevel As IMultiLanguageString

#End Region

#Region "Constructors & destructors"

    Public Sub New(name As IMultiLanguageString, proficiencyLevel As IMultiLanguageString)
        _Name = name
        _ProficiencyLevel = proficiencyLevel
    End Sub

#End Region

End Class
End Namespace
