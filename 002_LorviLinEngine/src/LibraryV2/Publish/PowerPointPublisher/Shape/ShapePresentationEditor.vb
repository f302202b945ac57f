' Publishes PowerPoint shapes into a stored library presentation: it adds the selected shape as a
' new slide, replaces a stored shape with the selected one, and deletes or renames stored shapes.
' Add and replace both open a temporary copy of the cached content file and paste the selected
' shape into it. They then extract a new stored-shape record, update the stored-item list and
' publish the copy with that list. Finally they tag the user's selected shape with the record and
' the distant path. Every paste first requires normal view with the slide pane showing, and
' placeholders are pasted through an intermediate copy on their own slide.
Imports System.Threading.Tasks
Imports DocumentFormat.OpenXml.Bibliography
Imports Microsoft.Office.Interop.PowerPoint
Imports PptShape = Microsoft.Office.Interop.PowerPoint.Shape
Imports LorviLin.Common
Imports LorviLin.Common.Bases.BagOfWordsV2
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Insert.Shapes
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.PowerPointPublisher.Shape
Friend Class ShapePresentationEditor
    Inherits PowerPointEditor(Of IPowerpointStoredShape)

    ''' <summary>
    ''' Turns a slide and shape from the working copy into a stored-shape record; its factory is
    ''' given a thumbnail creator.
    ''' </summary>
    Private ReadOnly _shapesExtractor As New ShapesExtractor(New PowerpointStoredShapeFactory(New ThumbnailCreator))

    Public Sub New(fileName As String, publishFolderPath As StructuredPath)
        MyBase.New(fileName, publishFolderPath)
    End Sub

    ''' <summary>
    ''' Deletes the stored shape, then the slide too once it holds no shapes, so an emptied slide
    ''' does not stay in storage.
    ''' </summary>
    Protected Overrides Sub DeleteFromPresentation(storedItem As IStoredItem, presentation As Presentation)
        Dim storedShape = DirectCast(storedItem, IPowerpointStoredShape)
        Dim slide As Slide = storedShape.GetSlide(presentation)
        Dim shape = storedShape.GetShape(slide)
        shape.Delete()
        If Not slide.ShapeList.Any Then slide.Delete()
    End Sub

    Protected Overrides Sub RenameInPresentation(
            storedItem As IPowerpointStoredShape, presentation As Presentation, newName As String)
        Dim slide As Slide = storedItem.GetSlide(presentation)
        Dim shape = storedItem.GetShape(slide)
        ' A fallback name is passed alongside the requested one.
        shape.SaferSetName(newName, "Unnamed Shape")
    End Sub

    Private Shared Sub ThrowIfWrongView()
        Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
        ' The second pane of the active window must be in slide view; copy-paste is only attempted
        ' in this layout, otherwise the wrong-view message is thrown.
        If activeWindow.ViewType = PpViewType.ppViewNormal AndAlso
           activeWindow.Panes(2).ViewType = PpViewType.ppViewSlide Then Return

        Throw New ImpossibleActionMessageException(Messages.PowerPoint.WrongPptView)
    End Sub

    Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IPowerpointStoredShape)) As Task
        Log.Info("Started")
        Dim shape As PptShape = SelectionParser.GetSelectedShapeOrThrow()
        ' The selection helper can return Nothing, in which case replacing does nothing.
        If shape Is Nothing Then Return

        Using temporaryDocument = TemporaryPresentation.FromCopyOf(cachedItem.CachedStorageUnit.GetContentFile)
            Dim newSlideAndShape = Await EditStoredShapeAsync(shape, cachedItem.StoredItem, temporaryDocument.Presentation)
            Dim newStoredShape = _shapesExtractor.Extract(newSlideAndShape.Item1, newSlideAndShape.Item2).StoredItem
            ' The new record keeps the replaced record's Id and Tags, so it stands in for the same
            ' library item.
            newStoredShape.Id = cachedItem.StoredItem.Id
            newStoredShape.Tags = cachedItem.StoredItem.Tags
            Dim storedItems = cachedItem.CachedStorageUnit.GetStoredItems
            ' The old record is swapped for the new one in the list that is then published
            ' together with the edited copy.
            storedItems.Remove(cachedItem.StoredItem)
            storedItems.Add(newStoredShape)
            Await Publisher.PublishAsync(New PowerPointContent(temporaryDocument.Presentation), storedItems, Nothing)
            ' Tagging happens after publishing, linking the user's shape to the new record and
            ' storage path.
            ShapesInserterBase(Of IPowerpointStoredShape).TagShape(shape, newStoredShape, cachedItem.CachedStorageUnit.DistantPath.PathAsString)
        End Using
        Log.Info("Success")
    End Function

    Private Shared Async Function EditStoredShapeAsync(
            newShape As PptShape, storedItem As IPowerpointStoredShape,
            storagePresentation As Presentation) As Task(Of (Slide, PptShape))
        Dim slide = storedItem.GetSlide(storagePresentation)
        Dim shape = storedItem.GetShape(slide)
        ' The stored shape's name is kept before deletion and reapplied to the pasted shape, so
        ' the replacement stays on the same slide under the same name.
        Dim sameName = shape.Name
        shape.Delete()
        Dim simpleShapes = slide.Shapes
        Dim newShapes = Await CopyPasteShapeOrPlaceHolderAsync(newShape, simpleShapes)
        ' ShapeRange is 1-based, so Item(1) is the first pasted shape.
        Dim simpleNewShape = newShapes.Item(1)
        simpleNewShape.SaferSetName(sameName, "Unnamed Shape")
        Return (slide, simpleNewShape)
    End Function

    Public Overrides Async Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
        Log.Info("Started")
        ' A storage unit holds at most 300 shape items; at 300 or more, adding throws.
        If cachedStorageUnit.CachedItems.OfType(Of ICache(Of IPowerpointStoredShape)).Count >= 300 Then
            Throw New ImpossibleActionMessageException(Messages.LibraryV2.Publish.MaxNumberOfItemReached)
        End If
        Dim shape As PptShape = SelectionParser.GetSelectedShapeOrThrow()
        If shape Is Nothing Then Return Nothing
        Dim storedShape = Await AddShapeInPresentationAsync(cachedStorageUnit, shape)
        Log.Info("Success")
        Return storedShape
    End Function

    Private Async Function AddShapeInPresentationAsync(
            cachedStorageUnit As ICachedStorageUnit, shape As PptShape) As Task(Of IPowerpointStoredShape)
        Log.Info("Started")
        StatsTracker.TrackRepeatedActions(LorviLinActions.LibShapePublished, 1, Nothing)
        Dim simpleStoredShape As IPowerpointStoredShape
        Using temporaryDocument = TemporaryPresentation.FromCopyOf(cachedStorageUnit.GetContentFile)
            Dim storedSlideAndShape = Await StoreShapeAsync(temporaryDocument.Presentation, shape)
            simpleStoredShape = _shapesExtractor.Extract(storedSlideAndShape.Item1, storedSlideAndShape.Item2).StoredItem
            Dim storedItems = cachedStorageUnit.GetStoredItems
            storedItems.Add(simpleStoredShape)
            Await Publisher.PublishAsync(New PowerPointContent(temporaryDocument.Presentation), storedItems, Nothing)
            ShapesInserterBase(Of IPowerpointStoredShape).TagShape(shape, simpleStoredShape, cachedStorageUnit.DistantPath.PathAsString)
        End Using
        Log.Info("Success")
        Return simpleStoredShape
    End Function

    Private Shared Async Function StoreShapeAsync(presentation As Presentation, shapeToStore As PptShape) _
        As Task(Of (Slide As Slide, Shape As PptShape))
        Dim slides As Slides = presentation.Slides
        ' AddSlide inserts at this index, so with 5 slides the new one lands at position 5, ahead
        ' of the current last slide; an empty deck gives index 1.
        Dim newIndex As Integer = Math.Max(slides.Count, 1)
        Dim layout As CustomLayout = presentation.LastLayoutOfFirstMaster()
        Dim newSlide As Slide = slides.AddSlide(newIndex, layout)
        Dim simpleShapes = newSlide.Shapes
        'Remove default placeholders
        If simpleShapes.Count > 0 Then simpleShapes.Range().Delete()
        Dim newRange = Await CopyPasteShapeOrPlaceHolderAsync(shapeToStore, simpleShapes)
        ' The first shape of the pasted range is returned as the stored shape.
        Return (newSlide, newRange(1))
    End Function

    Private Shared Async Function CopyPasteShapeOrPlaceHolderAsync(
            shapeToCopy As PptShape, shapes As Shapes) As Task(Of ShapeRange)
        ThrowIfWrongView()
        ' Ordinary shapes are pasted directly; placeholders take the conversion path below.
        If Not shapeToCopy.IsPlaceholder Then Return Await CopyPasteShapeAsync(shapeToCopy, shapes)

        Return Await ConvertPlaceHolderAndCopyPasteAsync(shapeToCopy, shapes)
    End Function

    Private Shared Async Function ConvertPlaceHolderAndCopyPasteAsync(
            shapeToCopy As PptShape, shapes As Shapes) As Task(Of ShapeRange)
        ' The placeholder is first pasted onto its own slide, the user's slide, not into the
        ' target shapes.
        Dim slide = DirectCast(shapeToCopy.Parent, Slide)
        Dim simpleShapes = slide.Shapes
        Dim pastedShapes = Await CopyPasteShapeAsync(shapeToCopy, simpleShapes)
        Try
            'We allow placeholer to react to resize event
            pastedShapes.Top = shapeToCopy.Top
            ' Matching Top and Left places the intermediate copy over the original before it is
            ' copied again.
            pastedShapes.Left = shapeToCopy.Left
            ' The intermediate copy, not the placeholder itself, is what gets pasted into the
            ' target collection.
            Return Await CopyPasteShapeAsync(pastedShapes(1), shapes)
        Finally
            ' The intermediate copy is removed from the user's slide whether or not the second
            ' paste succeeds.
            pastedShapes.Delete()
        End Try
    End Function

    Private Shared Async Function CopyPasteShapeAsync(shapeToCopy As PptShape, shapes As Shapes) _
        As Task(Of ShapeRange)
        ' Copying and pasting into the target collection is delegated to the shape extension,
        ' which returns the pasted range.
        Return Await shapeToCopy.CopyPasteFunctionToShapesAsync(shapes)
    End Function
End Class
End Namespace
