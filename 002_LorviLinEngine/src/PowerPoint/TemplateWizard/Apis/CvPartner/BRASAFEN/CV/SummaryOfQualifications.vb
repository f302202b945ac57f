' Implements ISummaryOfQualifications as a read-only holder of a multi-language description and an
' array of multi-language sector texts, both passed to the constructor.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Public Class SummaryOfQualifications
    Implements ISummaryOfQualifications

#Region "Properties"

    Public ReadOnly Property Description As IMultiLanguageString Implements ISummaryOfQualifications.Description

    Public ReadOnly Property Sectors As IMultiLanguageString() Implements ISummaryOfQualifications.Sectors

#End Region

#Region "Constructors & destructors"

    Public Sub New(description As IMultiLanguageString, sectors As IMultiLanguageString())
        _Description = description
        ' The array reference is stored as given, so later changes to elements of the caller's
        ' array show through Sectors.
        _Sectors = sectors
    End Sub

#End Region

End Class
End Namespace
