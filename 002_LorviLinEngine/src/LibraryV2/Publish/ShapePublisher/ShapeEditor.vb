' Edits a shape storage unit by rebuilding its full item list and republishing that whole list
' through a ShapePublisher, rather than changing single items in place. Add and replace take the
' application's current shape selection and turn it into stored shapes. They append those shapes
' to the unit's existing items, publish, and then write metadata back onto the source shapes.
' Delete and rename reuse the cached unit's items, and delete defers its publish behind a returned
' callback. Before publishing, the stored shapes among the items get their shape data filled from
' the cached unit.
Imports System.Threading.Tasks
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.ShapePublisher
    Friend Class ShapeEditor
        Inherits StorageUnitEditor

        Private ReadOnly _shapePublisher As ShapePublisher

        Sub New(storageUnitName As String, directoryPath As Common.Helpers.StructuredPath)
            _shapePublisher = New ShapePublisher(storageUnitName, directoryPath)
        End Sub

        ''' <summary>
        ''' Nothing is published here. The remaining items are computed now and captured, and the
        ''' publish only runs when the caller invokes the returned function.
        ''' </summary>
        Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
            Dim items = BuildItemsExcept(cachedItems)

            Return Function() _shapePublisher.PublishAsync(items)
        End Function

        Private Function BuildItemsExcept(cachedItem As ICache(Of IStoredItem)) As List(Of IStoredItem)
            Return BuildItemsExcept(New List(Of ICache(Of IStoredItem)) From {cachedItem})
        End Function

        Private Function BuildItemsExcept(cachedItems As List(Of ICache(Of IStoredItem))) As List(Of IStoredItem)
            ' The unit comes from the first entry, so all entries are expected to belong to one
            ' unit, and an empty list throws.
            Dim unit = cachedItems.First().CachedStorageUnit
            Dim unitIds = cachedItems.Select(Function(ci) ci.StoredItem.Id)
            ' Items are matched by Id, so every stored item whose Id equals that of a removed
            ' entry is dropped.
            Dim remainingItems = unit.GetStoredItems().Where(Function(shape) Not unitIds.Contains(shape.Id)).ToList()

            FillShapeData(unit, remainingItems)

            Return remainingItems
        End Function

        Private Sub FillShapeData(cachedStorageUnit As ICachedStorageUnit, storedItems As List(Of IStoredItem))
            ' Only items that are StoredShape get filled, and other stored item kinds pass through
            ' unchanged.
            storedItems.OfType(Of Storage.Shape.StoredShape)().ToList().ForEach(Sub(sh) sh.FillShapeData(cachedStorageUnit))
        End Sub

        Private Shared Function GetSelectedShapesOrThrowIfIncompatible() As List(Of IShapeWrapper)
            Return ApplicationSpecificShapeActions.AppSpecificShapeActionsModule.AppSpecificShapeActions.GetSelectedShapesOrThrowIfIncompatible()
        End Function

        Public Overrides Async Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
            Dim selectedShapes = GetSelectedShapesOrThrowIfIncompatible()
            Dim storedShapes = _shapePublisher.BuildStoredShapes(selectedShapes)
            Dim remainingItems = cachedStorageUnit.GetStoredItems()
            remainingItems.AddRange(storedShapes)
            FillShapeData(cachedStorageUnit, remainingItems)
            Dim storageUnit = Await _shapePublisher.PublishAsync(remainingItems)
            ApplicationSpecificShapeActions.AppSpecificShapeActionsModule.AppSpecificShapeActions.StoreMetaDataOnSourceShapes(selectedShapes, storedShapes, storageUnit)

            ' Only the first stored shape is returned, even when several were selected and
            ' published.
            Return storedShapes(0)
        End Function

        Protected Overrides Async Function RenameAsync(cachedItem As ICache(Of IStoredItem), newName As String) As Task
            ' An unchanged name returns early, so no publish happens.
            If newName = cachedItem.StoredItem.NameEvenIfEmpty Then
                Return
            End If

            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            Dim remainingItems = cachedStorageUnit.GetStoredItems()
            cachedItem.StoredItem.Name = newName
            FillShapeData(cachedStorageUnit, remainingItems)
            Await _shapePublisher.PublishAsync(remainingItems)
        End Function

        Protected Overrides Async Function RepublishFullStorageUnitAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            Dim remainingItems = cachedStorageUnit.GetStoredItems()
            FillShapeData(cachedStorageUnit, remainingItems)
            Await _shapePublisher.PublishAsync(remainingItems)
        End Function

        Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Dim remainingItems = BuildItemsExcept(cachedItem)
            Dim selectedShapes = GetSelectedShapesOrThrowIfIncompatible()
            Dim storedShapes = _shapePublisher.BuildStoredShapes(selectedShapes)
            ' Single throws unless the selection produced exactly one stored shape, so replace
            ' works on one shape at a time.
            Dim defaultMetaStoredShape = storedShapes.Single()
            ' Copying the name, Id and tags gives the new shape the replaced item's identity
            ' within the unit.
            defaultMetaStoredShape.Name = cachedItem.StoredItem.NameEvenIfEmpty
            defaultMetaStoredShape.Id = cachedItem.StoredItem.Id
            defaultMetaStoredShape.Tags = cachedItem.StoredItem.Tags

            remainingItems.AddRange(storedShapes)
            Dim storageUnit = Await _shapePublisher.PublishAsync(remainingItems)
            ApplicationSpecificShapeActions.AppSpecificShapeActionsModule.AppSpecificShapeActions.StoreMetaDataOnSourceShapes(selectedShapes, storedShapes, storageUnit)
        End Function

    End Class
End Namespace
