' Per-application shape publishing steps: get the selected shapes, throwing if incompatible,
' supply edit and add check lists, and store metadata on source shapes from their stored items and
' storage unit.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools

Namespace LibraryV2.Publish.ShapePublisher.ApplicationSpecificShapeActions
    Public Interface IAppSpecificShapeActions
        Sub StoreMetaDataOnSourceShapes(shapes As List(Of IShapeWrapper), storedShapes As List(Of IStoredItem), distantStorageUnit As IStorageUnit)

        Function GetSelectedShapesOrThrowIfIncompatible() As List(Of IShapeWrapper)

        Function GetEditChecks() As IEngineCheckList
        Function GetAddChecks() As IEngineCheckList

    End Interface
End Namespace
