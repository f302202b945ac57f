' Wraps a shape that sits on a slide so the slide check can query it, replace it and walk its
' sub-shapes. Library-insertion status, edition info and the reminder tag are each read through
' OfficeDispatcher on first access and then cached for the adapter's lifetime. Replacement inserts
' a shape from a cached library item into the owning slide's Shapes collection and repoints this
' adapter at the new COM shape. The recursive walk wraps every sub-shape as another ShapeFromSlide
' that shares the same slide adapter.
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerPoint.SlideCheck
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.SlideCheck.Adapters
    ''' <summary>
    ''' A Shape created form a slide shape
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class ShapeFromSlide
        Inherits ShapeAdapter
        Implements IShapeFromSlide
        Public ReadOnly Property Slide As ISlideAdapter Implements IShapeFromSlide.Slide

        ''' <summary>
        ''' If the shape has been inserted from library
        ''' </summary>
        Private _isLibraryShape As Boolean? = Nothing

        ''' <summary>
        ''' The Office lookup runs only on the first read, so later changes to the shape's library
        ''' data are not seen by this adapter.
        ''' </summary>
        Private ReadOnly Property IsLibraryShape As Boolean Implements IShapeFromSlide.IsLibraryShape
            Get
                If Not _isLibraryShape.HasValue Then _isLibraryShape = OfficeDispatcher.Dispatch(Function() ShapeEditionInfo.HasBeenInsertedFromLibrary(Shape))
                Return _isLibraryShape.Value
            End Get
        End Property

        Public Sub New(shape As Microsoft.Office.Interop.PowerPoint.Shape, slide As ISlideAdapter)
            MyBase.New(shape, slide.Presentation)
            Me.Slide = slide
        End Sub

        ''' <summary>
        ''' A separate flag is needed because _editionInfo legitimately stays Nothing when the shape
        ''' carries no edition info, and the flag stops that lookup from being repeated.
        ''' </summary>
        Private _editionInfoIsLoaded As Boolean = False
        Private _editionInfo As ShapeLibrary.ShapeEditionInfo = Nothing

        Public ReadOnly Property EditionInfo As ShapeLibrary.ShapeEditionInfo Implements IShapeFromSlide.EditionInfo
            Get
                If Not _editionInfoIsLoaded Then
                    ' The flag is set before the Office calls, so if either call throws, later
                    ' reads return Nothing without trying again.
                    _editionInfoIsLoaded = True
                    If OfficeDispatcher.Dispatch(Function() ShapeEditionInfo.ExistsOnShape(Shape)) Then
                        _editionInfo = OfficeDispatcher.Dispatch(Function() ShapeEditionInfo.GetInformation(Shape))
                    End If
                End If

                Return _editionInfo
            End Get
        End Property

        Private _isReminderShape As Boolean?
        Public ReadOnly Property IsReminderShape As Boolean Implements IShapeFromSlide.IsReminderShape
            Get
                If Not _isReminderShape.HasValue Then
                    ' Only the presence of the "NAME" shape tag is tested, not its value.
                    _isReminderShape = OfficeDispatcher.Dispatch(Function() TagKeys.ShapesTags.IsFoundOnShape(Shape, "NAME"))
                End If
                Return _isReminderShape.Value
            End Get
        End Property

        Public Sub ReplaceBy(cachedShape As ICache(Of IStoredItem)) Implements IShapeFromSlide.ReplaceBy
            ' Replacement and cleanup run inside one dispatched block, so cleanup follows the
            ' insert on the Office side.
            OfficeDispatcher.Dispatch(Sub()
                                          Replace(cachedShape)
                                          CleanComObjectsMembersAfterDeletion()
                                      End Sub
            )
        End Sub

        Private Sub Replace(cachedShape As ICache(Of IStoredItem))
            ' The cast requires the owning slide adapter to be a SlideAdapter, because only that
            ' type exposes the underlying COM slide; any other ISlideAdapter raises
            ' InvalidCastException.
            Dim comSlide As Microsoft.Office.Interop.PowerPoint.Slide = CType(Slide, SlideAdapter).GetComSlide()

            ' The PowerPoint stored-shape cache type is tested first, and the plain stored-shape
            ' cache only when that test fails.
            If TypeOf cachedShape Is ICache(Of IPowerpointStoredShape) Then
                Dim toDel As New OldPowerPointShapesInserter(CType(cachedShape, ICache(Of IPowerpointStoredShape)))
                ' Shape is reassigned to the shape returned by InsertAndReplace, so after
                ' replacement this adapter refers to the newly inserted COM shape.
                Shape = toDel.InsertAndReplace(Shape, comSlide.Shapes)
            ElseIf TypeOf cachedShape Is ICache(Of IStoredShape) Then
                Dim toDel As New ShapesInserter(CType(cachedShape, ICache(Of IStoredShape)), LorviLinActions.NoTrack)
                Shape = toDel.InsertAndReplace(Shape, comSlide.Shapes)
            Else
                ' Any other cache type throws before Shape is touched, and because this runs
                ' inside ReplaceBy's dispatched block the cleanup step is skipped.
                Throw New ArgumentException("Error: item to replace is neither a .lib shape nor an obsolete .uplib shape")
            End If
        End Sub

        Private Function GetSubShapes() As IEnumerable(Of IShapeFromSlide)
            ' The Cast succeeds because sub-shape adapters are built by the BuildSubShapeAdapter
            ' override below, which always creates ShapeFromSlide instances.
            Return MyBase.GetSubShapes().Cast(Of ShapeFromSlide)()
        End Function

        ''' <summary>
        ''' The walk is depth-first and pre-order: the action sees a shape before its children, the
        ''' root receives the given parentShape (Nothing by default), and each child receives its
        ''' direct parent.
        ''' </summary>
        Public Sub ApplyOnShapeAndSubShapes(action As Action(Of IShapeFromSlide, IShapeFromSlide), Optional parentShape As IShapeFromSlide = Nothing) Implements IShapeFromSlide.ApplyOnShapeAndSubShapes
            action(Me, parentShape)
            For Each subShape In GetSubShapes()
                subShape.ApplyOnShapeAndSubShapes(action, Me)
            Next
        End Sub

        Protected Overrides Function BuildSubShapeAdapter(subShape As Microsoft.Office.Interop.PowerPoint.Shape) As IShapeAdapter
            ' Sub-shapes inherit this shape's slide adapter rather than looking up their own
            ' slide.
            Return New ShapeFromSlide(subShape, Me.Slide)
        End Function
    End Class
End Namespace
