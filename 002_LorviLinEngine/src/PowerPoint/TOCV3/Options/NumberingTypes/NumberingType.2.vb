' Decorators that wrap an INumberingType and change how section and subsection labels are put
' together. NumberingTypeDecoratorBase forwards every member it does not override to the wrapped
' instance. WithSectionInSubsectionLabel forces the section label into the whole subsection label,
' joined by a dot. Its subclass uses a separate translator for that embedded section number.
' WithConstrainedSectionNumber blanks the standalone section label and takes the embedded one from
' the numbering type chosen in an options view model. A call made inside a decorator goes to that
' object's most derived override first, and only then falls through to the wrapped instance.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Translation

Namespace PowerPoint.TOCV3.Options.NumberingTypes
    Friend Class WithSectionInSubsectionLabel
        Inherits NumberingTypeDecoratorBase

        ''' <summary>
        ''' WithConstrainedSectionNumber also uses this separator, so every decorator in this file
        ''' joins the two parts the same way.
        ''' </summary>
        Friend Const SeparatorBetweenSectionAndSubsection As String = "."

        Public Sub New(ByVal wrappedNumberingType As INumberingType)
            MyBase.New(wrappedNumberingType)
            ' The overriding ReadOnly auto-property can only be set in the constructor. Setting it
            ' to True replaces the wrapped value, so this decorator reports an embedded section
            ' label even when the wrapped type does not.
            HasSectionLabelInSubsectionLabel = True
        End Sub

        Public Overrides ReadOnly Property HasSectionLabelInSubsectionLabel As Boolean

        ''' <summary>
        ''' Reuses the standalone section label, which goes through any override of
        ''' GetSectionAloneLabel first. WithSectionInSubsectionLabelDifferentFromSectionLabelAlone
        ''' overrides this method to use its own translator instead.
        ''' </summary>
        Public Overrides Function GetSectionLabelInSubsectionLabel(ByVal index As Integer) As String
            Return GetSectionAloneLabel(index)
        End Function

        ''' <summary>
        ''' Calls the overridable GetSectionLabelInSubsectionLabel, so a subclass can change only
        ''' the section part. Example: sectionIndex 2 and subsectionIndex 3 give the section text
        ''' for 2, then ".", then the wrapped type's subsection text for 3.
        ''' </summary>
        Public Overrides Function GetWholeSubsectionLabel(ByVal sectionIndex As Integer, ByVal subsectionIndex As Integer) As String
            Return GetSectionLabelInSubsectionLabel(sectionIndex) & SeparatorBetweenSectionAndSubsection & GetSubsectionAloneLabel(subsectionIndex)
        End Function
    End Class

    Friend Class WithSectionInSubsectionLabelDifferentFromSectionLabelAlone
        Inherits WithSectionInSubsectionLabel
        ''' <summary>
        ''' Used only for the section number inside subsection labels. The standalone section label
        ''' still comes from the wrapped type.
        ''' </summary>
        Private ReadOnly _sectionInSubsectionTranslator As INumberTranslatorService
        Public Sub New(ByVal wrappedNumberingType As INumberingType, ByVal sectionInSubsectionTranslator As INumberTranslatorService)
            MyBase.New(wrappedNumberingType)
            _sectionInSubsectionTranslator = sectionInSubsectionTranslator
        End Sub

        Public Overrides Function GetSectionLabelInSubsectionLabel(ByVal index As Integer) As String
            Return _sectionInSubsectionTranslator.Translate(index)
        End Function
    End Class

    Friend Class WithConstrainedSectionNumber
        Inherits NumberingTypeDecoratorBase

        ''' <summary>
        ''' Options view model whose selected choice holds the numbering type that supplies the
        ''' section part of subsection labels.
        ''' </summary>
        Private ReadOnly _constraint As PowerPoint.TOCV3.UI.Options.ViewModels.ITocOptionViewModel(Of PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of INumberingType))

        Public Sub New(ByVal wrappedNumberingType As INumberingType, ByVal constraint As PowerPoint.TOCV3.UI.Options.ViewModels.ITocOptionViewModel(Of PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of INumberingType)))
            MyBase.New(wrappedNumberingType)
            _constraint = constraint
        End Sub

        ''' <summary>
        ''' Suppresses standalone section labels: every section index gives an empty string.
        ''' </summary>
        Public Overrides Function GetSectionAloneLabel(ByVal sectionIndex As Integer) As String
            Return String.Empty
        End Function

        Public Overrides Function GetWholeSubsectionLabel(ByVal sectionIndex As Integer, ByVal subsectionIndex As Integer) As String
            Dim subsectionLabel As String = GetSubsectionAloneLabel(subsectionIndex)

            ' The flag comes from the wrapped type because this class does not override it. When
            ' the flag is False, only the subsection text is returned.
            If Not HasSectionLabelInSubsectionLabel Then Return subsectionLabel

            ' Takes the section part from the constrained choice instead of
            ' GetSectionLabelInSubsectionLabel. This means the empty standalone label above does
            ' not blank it.
            Return GetSectionLabelFromConstraint(sectionIndex) & WithSectionInSubsectionLabel.SeparatorBetweenSectionAndSubsection & subsectionLabel
        End Function

        Private Function GetSectionLabelFromConstraint(ByVal sectionIndex As Integer) As String
            ' Null-conditional access returns Nothing when there is no selected choice or no
            ' numbering type. The & in GetWholeSubsectionLabel joins Nothing as an empty string,
            ' so the result then starts with the separator.
            Return _constraint.Value?.Value?.GetSectionAloneLabel(sectionIndex)
        End Function
    End Class

    ''' <summary>
    ''' Holds the wrapped instance and forwards each INumberingType member to it. Subclasses
    ''' override only the Overridable members they need to change.
    ''' </summary>
    Friend MustInherit Class NumberingTypeDecoratorBase
        Implements INumberingType

        Private ReadOnly _wrappedNumberingType As INumberingType

        Public Sub New(ByVal wrappedNumberingType As INumberingType)
            _wrappedNumberingType = wrappedNumberingType
        End Sub

        Public ReadOnly Property Name As String Implements INumberingType.Name
            Get
                Return _wrappedNumberingType.Name
            End Get
        End Property

        Public ReadOnly Property Type As NumberingOptions.NumberingTypes Implements INumberingType.Type
            Get
                Return _wrappedNumberingType.Type
            End Get
        End Property

        Public Overridable ReadOnly Property HasSectionLabelInSubsectionLabel As Boolean Implements INumberingType.HasSectionLabelInSubsectionLabel
            Get
                Return _wrappedNumberingType.HasSectionLabelInSubsectionLabel
            End Get
        End Property

        Public Overridable Function GetSectionAloneLabel(ByVal index As Integer) As String Implements INumberingType.GetSectionAloneLabel
            Return _wrappedNumberingType.GetSectionAloneLabel(index)
        End Function

        Public Overridable Function GetSectionLabelInSubsectionLabel(ByVal index As Integer) As String Implements INumberingType.GetSectionLabelInSubsectionLabel
            Return _wrappedNumberingType.GetSectionLabelInSubsectionLabel(index)
        End Function

        ''' <summary>
        ''' Not Overridable, so every decorator takes its subsection text straight from the wrapped
        ''' type.
        ''' </summary>
        Public Function GetSubsectionAloneLabel(ByVal subsectionIndex As Integer) As String Implements INumberingType.GetSubsectionAloneLabel
            Return _wrappedNumberingType.GetSubsectionAloneLabel(subsectionIndex)
        End Function

        Public Overridable Function GetWholeSubsectionLabel(ByVal sectionIndex As Integer, ByVal subsectionIndex As Integer) As String Implements INumberingType.GetWholeSubsectionLabel
            Return _wrappedNumberingType.GetWholeSubsectionLabel(sectionIndex, subsectionIndex)
        End Function
    End Class
End Namespace
