' Reports text runs in placeholder shapes whose font lies outside the set taken from the matching
' layout shape and the master's main placeholder. The overrides supply the steps of the base
' checker: which shapes to skip, the accepted fonts for a shape, the font of a run, and the
' warning to raise. The mapper finds the layout shape for a slide shape.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
    ''' <summary>
    ''' Checks whether shape fonts deviate from the layout or the master, when these are clear.
    ''' </summary>
    Friend Class FontDeviationFromLayoutAndMasterChecker : Inherits FontCheckerBase(Of Common.Style.FontStyle)

        ''' <summary>
        ''' Takes the class name through NameOf, so renaming the class changes this value.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String = NameOf(FontDeviationFromLayoutAndMasterChecker)

        Public Sub New(mapper As IPlaceholderSlideToLayoutMapper)
            _mapper = mapper
        End Sub

        Protected Overrides Function MustIgnoreShape(shape As IShapeAdapter) As Boolean
            ' Skips shapes with no text range and shapes that are not placeholders, so only
            ' placeholders with text are checked.
            Return shape.TextRange Is Nothing OrElse shape.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder
        End Function

        Protected Overrides Function GetAcceptedFonts(shape As IShapeFromSlide) As HashSet(Of Common.Style.FontStyle)
            Dim master = shape.Slide.Master
            ' Nothing when no layout shape matches; the master fonts alone are then accepted.
            Dim layoutShape = _mapper.GetCorrespondingLayoutShape(shape)
            Dim masterFonts = master.GetFontsUsedInMainPlaceholder()
            Dim layoutFonts = If(layoutShape IsNot Nothing, layoutShape.GetFontsUsedInShape(), Enumerable.Empty(Of Common.Style.FontStyle))

            Dim fonts = layoutFonts.Concat(masterFonts)
            ' The set removes fonts that appear in both the layout and the master.
            Return fonts.ToHashSet()
        End Function

        Protected Overrides Function BuildFromRun(run As IRunAdapter) As Common.Style.FontStyle
            Return run.Font
        End Function

        Protected Overrides Function BuildWarning(shapeLocation As IShapeLocation, run As IRunAdapter, currentFont As Common.Style.FontStyle, acceptedFonts As HashSet(Of Common.Style.FontStyle)) As IGroupableWarning
            ' PowerPoint's Start is one-based, so 1 is subtracted to get a zero-based offset; a
            ' run starting at character 5 gives offset 4.
            Dim location As New Locations.TextLocation(shapeLocation, run.Start - 1, run.Length)
            ' New lines are stripped from the located text before it is used as the warning's
            ' context.
            Return New Warnings.FontStyleWarnings.FontDeviationFromLayoutWarning(location, currentFont, acceptedFonts, GetContextWithoutNewLines(GetLocationText(location)))
        End Function

#Region "Variables"
        ''' <summary>
        ''' Assigned once in the constructor.
        ''' </summary>
        Private _mapper As IPlaceholderSlideToLayoutMapper
#End Region

    End Class

End Namespace
