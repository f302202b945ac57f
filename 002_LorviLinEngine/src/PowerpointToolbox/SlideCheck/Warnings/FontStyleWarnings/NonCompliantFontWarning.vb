' Reports text whose font is not among the allowed font names and offers one replacement fixer per
' allowed font. The actual font style is kept as the context, and it also serves as the grouping
' key, so warnings on the same font can be merged into one grouped warning. Fixers are exposed two
' ways: as a lazy sequence through the public property and as a materialized list through the
' interface member.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers.FontStyleFixer
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common
Namespace PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

    Friend Class NonCompliantFontWarning
        Implements IGroupableWarning

        Public Sub New(ByVal location As TextLocation, ByVal actualFontStyle As String, ByVal allowedFontNames As HashSet(Of String), ByVal extendedContext As String)
            Me.Location = location
            Me.Context = actualFontStyle
            Me.ExtendedContext = extendedContext
            ' Location is assigned before the fixers are built for it. An empty allowed-font set
            ' yields no fixers.
            Me.Fixers = Me.BuildFixers(allowedFontNames)
        End Sub

        Private Function BuildFixers(ByVal allowedFontNames As HashSet(Of String)) As IEnumerable(Of IFixer)
            ' Select is deferred, so no fixer exists until the sequence is enumerated, and each
            ' enumeration creates new fixer objects; with two allowed fonts it produces two fixers
            ' targeting the same text location.
            Return allowedFontNames.Select(Function(fontName) New NonCompliantFontFixer(Me.Location, fontName))
        End Function

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location

        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                Dim highlighter = New OverlayRectanglesFocuser(Me.Location)
                Return New Focuser(Me.Location, highlighter)
            End Get
        End Property

        Private ReadOnly Property FixersProp As List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers
            Get
                ' The interface member is private, so callers typed as this class see the
                ' IEnumerable, while each read through IWarning builds a new List by re-running
                ' the deferred Select.
                Return Me.Fixers.Cast(Of IFixer)().ToList()
            End Get
        End Property

        Public ReadOnly Property Fixers As IEnumerable(Of IFixer)

        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context

        ' Warnings on the same font are grouped into one.
        Public ReadOnly Property NameForGrouping As String Implements IGroupableWarning.NameForGrouping
            Get
                Return Me.Context
            End Get
        End Property

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext

        ''' <summary>
        ''' Type and Description are read from the localized message resources once, when the
        ''' warning is created.
        ''' </summary>
        Public ReadOnly Property Type As String = Language.Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFont Implements IWarning(Of ITextLocation).Type

        Public ReadOnly Property Description As String = Language.Messages.PowerPoint.SlideCheck.Description.NonCompliantFont Implements IWarning(Of ITextLocation).Description
    End Class


End Namespace
