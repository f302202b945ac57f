' Prepares the agenda storage layouts for editing by copying design from the content layouts they
' mirror. Both entry points first replace the theme of the first agenda design with one built from
' the agenda slide layout, keeping its layouts and shapes. They then run a fixed five-step
' pipeline on content/agenda layout pairs supplied by the retriever. The single-layout path
' handles one type and selects its agenda layout. The all-layouts path first has the controller
' reload options and agenda shapes, then prepares every pair.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.Helpers.OperationsOnMastersAndLayouts

Namespace PowerPoint.TOCV3.TocLayoutsPreparationForEdition

    Public Class TocLayoutDesignCopier

        Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem
        Private ReadOnly _layoutTypeToContentAndTocLayoutsRetriever As LayoutTypeToContentAndTocLayoutsRetriever

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem, layoutTypeToContentAndTocLayoutsRetriever As LayoutTypeToContentAndTocLayoutsRetriever)
            _presentationAsTocItem = presentationAsTocItem
            _layoutTypeToContentAndTocLayoutsRetriever = layoutTypeToContentAndTocLayoutsRetriever
        End Sub

        ''' <summary>
        ''' For previews and migration of presentation
        ''' </summary>
        Public Sub CopySingleLayoutDesign(tocLayoutType As TocTemplateShape.TemplateUseType)
            CopyContentDesignTheme()

            ' Retrieve maps each layout type to a pair: Item1 is the content layout used as the
            ' source and Item2 is the agenda layout used as the destination.
            Dim layoutPair = _layoutTypeToContentAndTocLayoutsRetriever.Retrieve()(tocLayoutType)
            SelectTocLayout(layoutPair)
            PrepareTocLayoutsFromContentLayouts(layoutPair.Item1, layoutPair.Item2)
        End Sub

        Public Sub CopyAllDividerLayoutsDesign(tocController As TocController)
            tocController.RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()

            CopyContentDesignTheme()

            Dim layoutsPair = _layoutTypeToContentAndTocLayoutsRetriever.Retrieve().Values
            layoutsPair.ForEach(Sub(layoutPair) PrepareTocLayoutsFromContentLayouts(layoutPair.Item1, layoutPair.Item2))
        End Sub

        Private Sub CopyContentDesignTheme()
            Dim presentation = _presentationAsTocItem.Pres
            Dim tocLayout = _presentationAsTocItem.tocOptions.UsedSlideLayouts.TocSlidesLayout
            ' FirstOrDefault yields Nothing when the presentation has no agenda design; only the
            ' first design receives the theme.
            Dim firstTocDesign = presentation.TocDesigns().FirstOrDefault()
            Dim designTheme = Helpers.OperationsOnMastersAndLayouts.DesignTheme.CreateFromTocLayout(tocLayout, presentation)
            designTheme.ReplaceButKeepLayoutsAndShapes(firstTocDesign)
        End Sub

        Private Shared Sub SelectTocLayout(layoutPair As (Microsoft.Office.Interop.PowerPoint.CustomLayout, Microsoft.Office.Interop.PowerPoint.CustomLayout))
            ' Pending events are processed before the pair's agenda layout (Item2) is selected.
            Engine.PowerPoint.DoEvents(True)
            layoutPair.Item2.Select()
        End Sub

        Private Shared Sub PrepareTocLayoutsFromContentLayouts(sourceLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout, destinationLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout)
            Dim copyGuidesStep As IStep = New CopySteps.ResetAndCopyLayoutAndMasterGuides(sourceLayout, destinationLayout)
            Dim removeNonTocShapesStep As IStep = New EditionSteps.RemoveNonTocShapes(destinationLayout)
            Dim hideBackgroundGraphicsStep As IStep = New EditionSteps.HideBackgroundGraphics(destinationLayout)
            Dim copyNonPlaceHolderShapes As IStep = New CopySteps.CopyNonPlaceholderShapesFromLayoutAndMaster(sourceLayout, destinationLayout)
            Dim fillTocShapesWithMeaningfulDescription = New EditionSteps.FillTocShapesWithMeaningfulDescription(destinationLayout)

            ' Order matters here. Guides are reset first, then non-agenda shapes are removed and
            ' background graphics hidden before shapes are copied from the source layout and
            ' master, so the removal step does not strip the copied shapes. Descriptions are
            ' filled last, into the agenda shapes that remain.
            Dim steps As List(Of IStep) = New List(Of IStep) From {
                copyGuidesStep,
                removeNonTocShapesStep,
                hideBackgroundGraphicsStep,
                copyNonPlaceHolderShapes,
                fillTocShapesWithMeaningfulDescription
            }
            steps.ForEach(Sub(s) s.Execute())
        End Sub

    End Class

End Namespace
