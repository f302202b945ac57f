' Flags text runs whose font name is not among the fonts the presentation's designs allow. The
' allowed set joins each design's FontNames with every font used in the shapes of its slide master
' and custom layouts, including nested sub-shapes. The set is built from the presentation of the
' first shape checked and then cached on the instance. Each warning points at the run's text span
' and carries that text with newlines removed.
Imports Microsoft.Office.Core
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Style
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Friend Class NonCompliantFontChecker
    Inherits FontCheckerBase(Of String)

    Public Overrides ReadOnly Property Name As String = "NonCompliantFontChecker"

    ''' <summary>
    ''' Filled on the first GetAcceptedFonts call and never reset, so an instance assumes every
    ''' shape it checks belongs to that same presentation.
    ''' </summary>
    Private _acceptedFonts As HashSet(Of String)

    Protected Overrides Function MustIgnoreShape(shape As IShapeAdapter) As Boolean
        ' Shapes with no text and placeholder shapes are skipped entirely, so their runs are never
        ' compared.
        Return shape.TextRange Is Nothing OrElse shape.Type = MsoShapeType.msoPlaceholder
    End Function

    Protected Overrides Function GetAcceptedFonts(shape As IShapeFromSlide) As HashSet(Of String)
        If _acceptedFonts Is Nothing Then
            Dim presentation = shape.Slide.Presentation
            _acceptedFonts = BuildAcceptedFontsSet(presentation)
        End If

        Return _acceptedFonts
    End Function

    Protected Overrides Function BuildFromRun(run As IRunAdapter) As String
        Return run.Font.Name
    End Function

    Protected Overrides Function BuildWarning(shapeLocation As IShapeLocation, run As IRunAdapter, currentFontName As String,
                                                 acceptedFonts As HashSet(Of String)) As IGroupableWarning
        ' The offset is run.Start minus one: a run starting at 5 with length 3 gives offset 4,
        ' length 3.
        Dim locationOfSentence As New TextLocation(shapeLocation, run.Start - 1, run.Length)
        Return New NonCompliantFontWarning(locationOfSentence, currentFontName, acceptedFonts,
                                           GetContextWithoutNewLines(GetLocationText(locationOfSentence)))
    End Function

    Private Shared Function BuildAcceptedFontsSet(presentation As IPresentationAdapter) As HashSet(Of String)
        Dim designs = presentation.Designs

        Dim fontNames = designs.SelectMany(AddressOf GetFontsFromDesign)

        ' ToHashSet drops duplicate names that several designs or shapes share.
        Return fontNames.ToHashSet()
    End Function

    Private Shared Function GetFontsFromDesign(design As IDesignAdapter) As IEnumerable(Of String)
        Dim designFontNames = design.FontNames
        Dim masterShapes = GetShapesFromMaster(design.SlideMaster)

        Dim masterShapesFontNames = masterShapes.SelectMany(AddressOf GetFontNames)

        Return designFontNames.Union(masterShapesFontNames)
    End Function

    Private Shared Function GetShapesFromMaster(master As IMasterAdapter) As IEnumerable(Of IShapeAdapter)
        ' The shapes of all custom layouts under this master are gathered alongside the master's
        ' own shapes.
        Dim layoutsMasterShapes = master.CustomLayouts.SelectMany(Function(l) l.Shapes)
        Dim masterShapes = master.Shapes.Union(layoutsMasterShapes)

        ' Each shape is expanded to its sub-shapes plus itself, so fonts inside grouped shapes
        ' also count as accepted.
        Return masterShapes.SelectMany(Function(shape) shape.GetSubShapes().Union({shape}))
    End Function

    Private Shared Function GetFontNames(shape As IShapeAdapter) As IEnumerable(Of String)
        Return shape.GetFontsUsedInShape().Select(Function(font) font.Name)
    End Function

End Class
End Namespace
