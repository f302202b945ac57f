' Inserts a set of content items, keyed by tombstone ID, into the active PowerPoint presentation,
' either all on the selected slide or one per newly added slide, depending on the template's
' OnePerSlide flag. The public async entry point first runs the engine's slide-selection checks
' and then branches. Both paths go through InsertInSlideAsync, which fetches the ordered shapes
' from the content provider, inserts them through a TombstoneInserter on the main-thread
' dispatcher, hides their outlines, optionally harmonizes their sizes and fits them into the
' target container. InsertedShapesCount is set only once an insertion path completes.
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.ContentSources.InputCells.CellViews
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeProcessing
Imports LorviLin.Engine.PowerPoint.Tombstone.DynamicTombstones
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.Pane.ViewModels
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeSnapshot
Imports Wpf = System.Windows

Namespace LibraryV2.ContentSources
    ''' <summary>
    ''' Inserts content items in a presentation.
    ''' </summary>
    Public Class ContentItemsInserterInPresentation
        ''' <summary>
        ''' Supplies both the IDs to insert and the per-shape data; every shape the provider returns
        ''' is looked up here by its ID, so an ID missing from this dictionary makes the indexer
        ''' throw.
        ''' </summary>
        Private ReadOnly _shapePersistentDataByIds As Dictionary(Of ITombstoneID, ShapePersistentData)
        Private ReadOnly _contentProviderService As IContentProviderReadServiceWithTemplates
        Private ReadOnly _itemGenerators As Dictionary(Of ITombstoneID, ITombstoneGenerator)
        Private ReadOnly _contentItemTemplate As TombstoneModel.IContentTemplate
        ''' <summary>
        ''' Stays zero until an insertion path finishes. In new-slide mode it is the number of
        ''' items; in selected-slide mode it is the number of shapes returned.
        ''' </summary>
        Private _insertedShapesCount As Integer = 0

        Public ReadOnly Property InsertedShapesCount As Integer
            Get
                Return _insertedShapesCount
            End Get

        End Property

        ''' <summary>
        ''' Optional; when Nothing, the inserted shapes are left where the inserter placed them and
        ''' not fitted into a container.
        ''' </summary>
        Private ReadOnly _targetContainerSizeAndPosition As ShapeSizeAndPosition

        ''' <summary>
        ''' Instantiate an instance of <see cref="ContentItemsInserterInPresentation"/>
        ''' </summary>
        Public Sub New(
                       shapePersistentDataByIds As Dictionary(Of ITombstoneID, ShapePersistentData),
                       contentProviderService As IContentProviderReadServiceWithTemplates,
                       itemGenerators As Dictionary(Of ITombstoneID, ITombstoneGenerator),
                       contentItemTemplate As TombstoneModel.IContentTemplate,
                       Optional targetContainerSizeAndPosition As ShapeSizeAndPosition = Nothing
        )
            _shapePersistentDataByIds = shapePersistentDataByIds
            _contentProviderService = contentProviderService
            _itemGenerators = itemGenerators
            _contentItemTemplate = contentItemTemplate
            _targetContainerSizeAndPosition = targetContainerSizeAndPosition
        End Sub

        ''' <summary>
        ''' Looks up the template's recommended layout under the current slide's master. If it is
        ''' not found, falls back to the current slide's own layout, or to the first layout in the
        ''' presentation when there is no current slide, and logs a warning.
        ''' </summary>
        Private Function GetLayout(presentation As Presentation, currentSlide As Slide) As CustomLayout
            Dim layout = presentation.GetLayoutByName(_contentItemTemplate.RecommendedLayoutName, If(currentSlide IsNot Nothing, currentSlide.Master, Nothing))
            If layout IsNot Nothing Then
                Return layout
            End If

            layout = If(currentSlide Is Nothing, presentation.LayoutsList().First(), currentSlide.CustomLayout)
            Log.Warning($"Layout named {_contentItemTemplate.RecommendedLayoutName} not found, using {layout.Name} instead")
            Return layout
        End Function

        ''' <summary>
        ''' Insert content items and return shapes that need to be arranged.
        ''' </summary>
        Public Async Function InsertAndReturnShapesToBeArrangedAsync() As Task(Of List(Of Shape))
            Dim checkList As New PowerpointEngineCheckList(True, True) With {
                    .CheckForSlideSelected = True
            }
            ' Returns an empty list when any check fails, after the user has been shown the
            ' messages, so the caller has nothing to arrange.
            If Not PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Engine.PowerPoint.Application, checkList, True).CheckResult Then
                Return New List(Of Shape)
            End If

            ' Each item gets its own slide, so there is no group of shapes to arrange and an empty
            ' list is returned.
            If _contentItemTemplate.OnePerSlide Then
                Await InsertInNewSlides()
                Return New List(Of Shape)
            End If

            Return Await InsertInSelectedSlide()
        End Function
#Region "Insert In Selected slides"
        Private Async Function InsertInSlideAsync(slide As Slide, idsToInsert As IList(Of ITombstoneID), Optional onePerSlide As Boolean = False) As Task(Of List(Of Shape))
            Try
                ' Casts to the base read service to get the shapes in the provider's order for the
                ' requested IDs.
                Dim insertedPowerpointObjects = Await DirectCast(_contentProviderService, IContentProviderReadService).GetOrderedTombstoneShapesAsync(idsToInsert.ToList())
                Dim shapesToInsert = insertedPowerpointObjects.Select(Function(t) New ShapeToInsert(t.TombstoneId, t.Shape, _shapePersistentDataByIds(t.TombstoneId)))
                ' The template selector ignores its string argument and always returns this
                ' inserter's single template.
                Dim insertedShapes = Await (New TombstoneInserter(slide, shapesToInsert.ToList(), _itemGenerators, Function(db As String) _contentItemTemplate, onePerSlide, _targetContainerSizeAndPosition)).InsertShapesAsync(Engine.Instance.MainThreadDispatcher)
                insertedShapes.ForEach(Sub(shape) shape.Line.Visible = False.ToMsoTriState)

                ' Sizes are harmonized only when the data source advertises the CanResize feature.
                If (_contentProviderService.Features.HasFlag(Connectors.DataSourceFeatures.CanResize)) Then insertedShapes = ArrangedShapeSolutionFinder.HarmonizeShapesSize(insertedShapes)

                insertedShapes = ProcessShapesForSelectedContainer(insertedShapes)

                ' This allows user to be able to work without focusing on the selection as it will ease his workflow when inserting DeckItems
                If insertedShapes.Count() = 1 Then insertedShapes.First().BringToFront()

                Return insertedShapes
            Catch ex As Exception
                Log.Fatal("Failed to insert content items in presentation", ex)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the manipulator's shapes only when at least one arrangement solution exists. If
        ''' there is none, or if any exception is thrown, the original list is returned unchanged,
        ''' so arranging can never make the insertion fail.
        ''' </summary>
        Private Function ProcessShapesForSelectedContainer(shapes As List(Of Shape)) As List(Of Shape)
            If _targetContainerSizeAndPosition Is Nothing Then Return shapes

            Dim targetContainer = New Container(_targetContainerSizeAndPosition.Left, _targetContainerSizeAndPosition.Top, _targetContainerSizeAndPosition.Width, _targetContainerSizeAndPosition.Height)

            Try
                Dim shapesManipulator = New ArrangedShapeSolutionFinder(shapes, targetContainer, New PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.ShapeOrganizer())
                Dim solutions = shapesManipulator.ComputePossibleSolutions()
                If solutions.Any() Then
                    Return shapesManipulator.Shapes
                End If
            Catch
            End Try

            Return shapes
        End Function

#End Region

#Region "Insert In New slides"
        Private Async Function InsertInNewSlides() As Task
            Dim app = Engine.PowerPoint.Application
            Dim presentation = app.ActivePresentation
            Dim slides = presentation.Slides
            ' Slide indexes are 1-based. For example, an insertion index of 3 makes slide 2 the
            ' reference slide for the master and the fallback layout, and an index of 0 leaves no
            ' reference slide.
            Dim insertionSlideIndex = ToolsPpt.GetInsertionLocationAfterLastSelectedSlide(app)

            Dim currentSlide As Slide = If(insertionSlideIndex > 0, slides.Item(insertionSlideIndex - 1), Nothing)
            Dim layout = GetLayout(presentation, currentSlide)
            Dim insertedShapes = New List(Of Shape)
            Dim slideInsertionIndex = insertionSlideIndex
            ' Adds one slide per key at successive indexes and awaits each insertion before moving
            ' on, so the new slides follow the dictionary's key order.
            For Each id In _shapePersistentDataByIds.Keys
                Dim slide = slides.AddSlide(slideInsertionIndex, layout)
                insertedShapes.AddRange(Await InsertInSlideAsync(slide, {id}, True))
                slideInsertionIndex += 1
            Next

            ' Selects the first of the newly added slides once all items are inserted.
            presentation.Slides(insertionSlideIndex).Select()
            _insertedShapesCount = _shapePersistentDataByIds.Count()
        End Function
#End Region

        ''' <summary>
        ''' Insert content items in selected slide.
        ''' </summary>
        Private Async Function InsertInSelectedSlide() As Task(Of List(Of Shape))
            Dim selection = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
            ' Inserts every key together on the first slide of the active selection.
            Dim insertedShapes = Await InsertInSlideAsync(selection(1), _shapePersistentDataByIds.Keys.ToArray())
            _insertedShapesCount = insertedShapes.Count
            Return insertedShapes
        End Function
    End Class
End Namespace
