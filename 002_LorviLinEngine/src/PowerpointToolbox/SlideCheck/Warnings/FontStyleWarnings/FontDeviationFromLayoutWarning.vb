Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers.FontStyleFixer
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common

Namespace PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

    ''' <summary>
    ''' Raised for a text location whose font is none of the fonts its layout or master uses; one
    ''' fixer a font of those. It can be merged into a GroupedWarning.
    ''' </summary>
    Friend Class FontDeviationFromLayoutWarning
        Implements IGroupableWarning

        Private ReadOnly _acceptedFonts As HashSet(Of Common.Style.FontStyle)

        Public Sub New(location As TextLocation, currentFont As Common.Style.FontStyle, acceptedFonts As HashSet(Of Common.Style.FontStyle), extendedContext As String)
            Me.Location = location
            Me.Context = currentFont.GetShortFontDescription()
            Me.ExtendedContext = extendedContext
            _acceptedFonts = acceptedFonts
        End Sub

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location

        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                Return New Focuser(Me.Location, New OverlayRectanglesFocuser(Me.Location))
            End Get
        End Property

        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers
            Get
                Return _acceptedFonts.Select(Function(font) CType(New FontDeviationFromLayoutFixer(Me.Location, font), IFixer)).ToList()
            End Get
        End Property

        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context

        ' Warnings on the same font are grouped into one.
        Public ReadOnly Property NameForGrouping As String Implements IGroupableWarning.NameForGrouping
            Get
                Return Me.Context
            End Get
        End Property

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext

        Public ReadOnly Property Type As String = Language.Messages.PowerPoint.SlideCheck.WarningType.FontDeviatesFromLayout Implements IWarning(Of ITextLocation).Type

        Public ReadOnly Property Description As String = Language.Messages.PowerPoint.SlideCheck.Description.FontDeviatesFromLayout Implements IWarning(Of ITextLocation).Description
    End Class
End Namespace
