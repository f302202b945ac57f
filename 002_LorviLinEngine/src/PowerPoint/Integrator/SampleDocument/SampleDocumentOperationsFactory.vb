' Yields, in run order, the operations that turn a copied presentation into a sample document.
' Create is an iterator, so each operation is built only when the caller reaches it while
' enumerating. The copy is first cut down to its title slide and the title content is filled, then
' content slides and sections are appended, and the first slide is refocused last. The shape style
' repository is fixed by the constructor. Layouts, the TOC controller, the table style service and
' the charts flag are supplied on each call.
Imports LorviLin.Engine.PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.SampleDocument

    Public Class SampleDocumentOperationsFactory

        Private ReadOnly _shapeStyleRepository As IShapeStyleRepository

        Public Sub New(shapeStyleRepository As IShapeStyleRepository)
            _shapeStyleRepository = shapeStyleRepository
        End Sub

        Public Iterator Function Create(ByVal tocController As TocController, ByVal titleOnlyLayout As CustomLayout, ByVal titleAndContentLayout As CustomLayout, ByVal tableStyleService As ITableStyleService, ByVal generateChartsSlide As Boolean) As IEnumerable(Of ISampleDocumentOperation)

            ' Runs before anything is appended, so the later additions come after the kept first
            ' slide.
            Yield New RemoveAllButTitleSlide()

            Yield New FillFooterShapesWithDefaultText()

            Yield New UpdateTitleSlide()

            Yield New AddInstructionsSlide(titleAndContentLayout)

            Yield New AddSectionDefaultFormat(tocController)

            Yield New AddDefaultFormatSlide(titleOnlyLayout)

            Yield New AddTextLevelsSlide(titleAndContentLayout)

            Yield New AddDefaultShapesSlide(titleOnlyLayout)

            Yield New InsertTableStyleSamples(tableStyleService, titleOnlyLayout)

            Yield New AddCustomShapes(titleOnlyLayout, _shapeStyleRepository)

            Yield New AddColorThemeSlide(titleOnlyLayout)

            Yield New AddFootnoteSlide(titleAndContentLayout)

            ' The charts slide is the only optional step; when the flag is False, the print slide
            ' directly follows the footnote slide.
            If generateChartsSlide Then
                Yield New AddDefaultPPTCharts(titleOnlyLayout)
            End If

            Yield New AddPrintSlide(titleOnlyLayout)

            Yield New AddAllSlideLayouts(tocController)

            Yield New AddManySectionsWithLongNameSlide(tocController, titleOnlyLayout)

            Yield New AddAppendix(tocController, titleOnlyLayout)

            Yield New AddGlobalTocSlide(tocController)

            ' Yielded last, after every slide and section has been added.
            Yield New RefocusFirstSlide()

        End Function

    End Class


End Namespace
