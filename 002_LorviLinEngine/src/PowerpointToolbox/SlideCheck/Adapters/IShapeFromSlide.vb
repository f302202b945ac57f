' Adds to the shape adapter its owning slide and library edition details, plus two operations that
' change things: replacing the shape from a cached stored item, and running an action over the
' shape and its sub-shapes.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary

Namespace PowerpointToolbox.SlideCheck.Adapters
Public Interface IShapeFromSlide
    Inherits IShapeAdapter

    ReadOnly Property Slide As ISlideAdapter
    ReadOnly Property IsLibraryShape As Boolean
    ReadOnly Property EditionInfo As ShapeEditionInfo
    ReadOnly Property IsReminderShape As Boolean
    Sub ReplaceBy(cachedShape As ICache(Of IStoredItem))
    ''' <summary>
    ''' parentShape defaults to Nothing, which is the value for a call made on a top-level shape.
    ''' </summary>
    Sub ApplyOnShapeAndSubShapes(action As Action(Of IShapeFromSlide, IShapeFromSlide), Optional parentShape As IShapeFromSlide = Nothing)
End Interface
End Namespace
