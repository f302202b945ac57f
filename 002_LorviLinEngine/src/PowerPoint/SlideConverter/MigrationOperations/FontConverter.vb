' Sets font names on shapes of the pasted slides in the target presentation. ExecuteAsync first
' has the presentation fonts wrapper replace added fonts and takes a reference font name from the
' target's first placeholder. It then walks every slide that is not an agenda, section or
' subsection divider, sorts its shapes by type, and passes three shape groups to AdjustFontInList.
' AdjustFontInList finds each shape's counterpart on the slide, and AdjustFont sets its font name,
' logging failures instead of throwing. All work runs synchronously, and the same slide range is
' returned in an already completed task.
Imports LorviLin.Engine.Contracts
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language

Namespace PowerPoint.SlideConverter.MigrationOperations

  Public Class FontConverter
      Implements IMigrationOperation

      Private ReadOnly _targetPresentation As PPT.Presentation

      Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingFonts Implements IMigrationOperation.OperationName

      Public Sub New(targetPresentation As PPT.Presentation)
          _targetPresentation = targetPresentation
      End Sub

      Public Function ExecuteAsync(slideRange As PPT.SlideRange) As Task(Of PPT.SlideRange) Implements IMigrationOperation.ExecuteAsync
          Dim fontsWrapper = New PresentationFontsWrapper(_targetPresentation)
          fontsWrapper.ReplaceAddedFonts()
          Dim referenceFontName = ReferenceFontNameFinder.GetFromFirstPlaceholderIn(_targetPresentation)
          Dim orderedPasteSlides = slideRange.ToList()
          For Each slide In orderedPasteSlides.Where(Function(s) Not s.IsAgendaSlideOrSectionOrSubsectionDivider())
              Dim themeFont = ReferenceFontNameFinder.TryGetThemeDefaultFontNameFrom(slide.Design)
              Dim sorter = New ShapeSorter()
              ' The same slide is passed as both source and destination, so the shapes sorted here
              ' are looked up again in that slide's own shape list below.
              sorter.ComputeTypesInStrictOrder(slide, slide)
              ' Simple shapes take the slide design's theme font; if that name comes back null or
              ' empty, AdjustFont leaves them unchanged.
              AdjustFontInList(sorter.GetSourceShapesOfType(ShapeType.SimpleShape), slide.Shapes.ToList(), themeFont)
              AdjustFontInList(sorter.GetSourceShapesOfType(ShapeType.ExcessPlaceHolderWithContent), slide.Shapes.ToList(), referenceFontName)
              AdjustFontInList(sorter.GetSourceShapesOfType(ShapeType.FakePlaceholder), slide.Shapes.ToList(), referenceFontName)
          Next

          Return Task.FromResult(slideRange)

      End Function


      Private Sub AdjustFontInList(sourceShapeList As IList(Of PPT.Shape), destinationShapeList As IList(Of PPT.Shape), fontName As String)

          Dim mapper As ShapesMapper = New ShapesMapper(destinationShapeList)

          For Each sourceShape As PPT.Shape In sourceShapeList
              Dim pastedShape As PPT.Shape = mapper.GetCorrespondingShape(sourceShape)
              ' A shape with no counterpart is logged and skipped, and the rest of the list is
              ' still processed.
              If pastedShape Is Nothing Then
                  Log.[Error]("Shape Adjuster: failure to find the corresponding pasted shape (slide " & CType(sourceShape.Parent, PPT.Slide).SlideNumber & ", shape " & sourceShape.Name)
              Else
                  AdjustFont(pastedShape, fontName)
              End If
          Next

      End Sub

      Private Shared Sub AdjustFont(shape As PPT.Shape, fontName As String)
          If String.IsNullOrEmpty(fontName) Then Return
          ' Group shapes pass this check too; any exception from reading the text frame or setting
          ' the name is caught below, so one shape cannot stop the loop.
          Dim correctType = shape.HasTextFrame OrElse shape.IsGroupShape()
          If Not correctType Then Return
          Try
              With shape.TextFrame.TextRange.Font
                  ' Setting the name on the whole text range gives every run of text in the shape
                  ' the same font.
                  .Name = fontName
              End With
          Catch ex As Exception
              Log.Error("Couldn't set the font name", ex)
          End Try
      End Sub
  End Class
End Namespace
