' A numbering scheme whose section and subsection labels each come from their own number
' translator, with subsection labels that never carry the section label. The first constructor
' supplies both translators; the second sets only the name and type.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools

Namespace PowerPoint.TOCV3.Options.NumberingTypes
Friend Class NumberingType
    Implements INumberingType

    ''' <summary>
    ''' Used only by GetSectionAloneLabel.
    ''' </summary>
    Private ReadOnly _sectionNumberTranslatorService As Translation.INumberTranslatorService
    ''' <summary>
    ''' Used by GetSubsectionAloneLabel, and so also by GetWholeSubsectionLabel.
    ''' </summary>
    Private ReadOnly _subsectionNumberTranslatorService As Translation.INumberTranslatorService
    Public ReadOnly Property Type As NumberingOptions.NumberingTypes Implements INumberingType.Type
    Public ReadOnly Property Name As String Implements INumberingType.Name

    Public Sub New(name As String, type As NumberingOptions.NumberingTypes, sectionNumberTranslatorService As Translation.INumberTranslatorService, subsectionNumberTranslatorService As Translation.INumberTranslatorService)
        Me.Name = name
        Me.Type = type
        Me._sectionNumberTranslatorService = sectionNumberTranslatorService
        Me._subsectionNumberTranslatorService = subsectionNumberTranslatorService
    End Sub

    ''' <summary>
    ''' Always False, matching GetSectionLabelInSubsectionLabel returning an empty string and
    ''' GetWholeSubsectionLabel ignoring the section index.
    ''' </summary>
    Public ReadOnly Property HasSectionLabelInSubsectionLabel As Boolean = False Implements INumberingType.HasSectionLabelInSubsectionLabel

    Public Sub New(name As String, type As NumberingOptions.NumberingTypes)
        Me.Name = name
        Me.Type = type
    End Sub

    Public Function GetSectionAloneLabel(index As Integer) As String Implements INumberingType.GetSectionAloneLabel
        Return _sectionNumberTranslatorService.Translate(index)
    End Function

    Public Function GetSectionLabelInSubsectionLabel(index As Integer) As String Implements INumberingType.GetSectionLabelInSubsectionLabel
        Return ""
    End Function

    Public Function GetSubsectionAloneLabel(subsectionIndex As Integer) As String Implements INumberingType.GetSubsectionAloneLabel
        Return _subsectionNumberTranslatorService.Translate(subsectionIndex)
    End Function

    ''' <summary>
    ''' The section index is dropped, so (2, 3) and (5, 3) both give the subsection translator's
    ''' label for 3.
    ''' </summary>
    Public Function GetWholeSubsectionLabel(sectionIndex As Integer, subsectionIndex As Integer) As String Implements INumberingType.GetWholeSubsectionLabel
        Return GetSubsectionAloneLabel(subsectionIndex)
    End Function
End Class
End Namespace
