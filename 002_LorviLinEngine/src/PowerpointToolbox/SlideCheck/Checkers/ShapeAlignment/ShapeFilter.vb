' Selects the shapes of a slide that take part in alignment checks. The ids of shapes attached to
' connectors are gathered first, so each shape gets the movability probe its connection needs.
' Shapes are dropped if they are headers, footers, connectors, rotated, reminder shapes,
' immovable, invisible or wholly off the slide. Of the rest, only special types and shapes with
' text, fill or border are kept.
Imports Microsoft.Office
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common.Extensions

Namespace PowerpointToolbox.SlideCheck.Checkers.ShapeAlignment

    ''' <summary>
    ''' Helper class to filter shapes.
    ''' </summary>
    Friend Class ShapeFilter
        Public Shared Function GetShapesPertinentForAlignment(slideLocation As SlideLocation) As List(Of IShapeFromSlide)
            Dim shapes = slideLocation.Slide.Shapes
            ' Holds the ids of every shape that some shape on the slide reports as connected.
            ' CanBeMoved uses the set to pick the probe whose change is undone afterwards.
            Dim connectedShapeIds = shapes.SelectMany(Function(c) c.GetConnectedShapeIds()).ToHashSet()
            Return shapes.Where(Function(sh) IsRelevantForAlignment(sh, connectedShapeIds)).ToList()
        End Function

        ''' <summary>
        ''' Check that the shape may be relevant to be considered as aligned
        ''' </summary>
        Private Shared Function IsRelevantForAlignment(shape As IShapeFromSlide, connectedShapeIds As HashSet(Of Integer)) As Boolean
            If (shape.IsFooterOrHeader OrElse shape.IsConnector OrElse shape.Geometry.Rotation <> 0 OrElse shape.IsReminderShape) OrElse Not CanBeMoved(shape, connectedShapeIds) Then Return False
            ' Discard invisible shapes
            If Not shape.Visible Then Return False
            If IsCompletelyOutsideSlide(shape) Then Return False
            ' Other shapes like charts, freeforms and groups
            Dim specialShape = IsSpecialShape(shape)

            ' Keep special shapes, shapes with text and shapes with fill or border
            Return specialShape OrElse shape.HasVisibleFill OrElse shape.HasVisibleBorder OrElse shape.HasText
        End Function

        Private Shared Function CanBeMoved(shape As IShapeFromSlide, connectedShapeIds As HashSet(Of Integer)) As Boolean
            If connectedShapeIds.Contains(shape.ID) Then
                Return CanSetShapeTopForConnectedShape(shape)
            Else
                Return CanSetShapeTop(shape)
            End If
        End Function

        Private Shared Function CanSetShapeTop(shape As IShapeFromSlide) As Boolean
            Try
                ' Movability is probed by writing Top back to its own value. Any exception, such
                ' as one from a locked shape, means the shape counts as not movable.
                shape.Geometry.Top = shape.Geometry.Top
            Catch
                Return False
            End Try
            Return True
        End Function

        Private Shared Function CanSetShapeTopForConnectedShape(shape As IShapeFromSlide) As Boolean
            Dim pptApp = Engine.PowerPoint.Application
            ' The probe write goes into its own undo entry, and the Undo in the Finally block
            ' reverts it whatever the result. If CommandBars is Nothing, no undo runs.
            pptApp.StartNewUndoEntry()
            Try
                Return CanSetShapeTop(shape)
            Finally
                pptApp.CommandBars?.ExecuteMso("Undo")
            End Try
        End Function

        Private Shared Function IsCompletelyOutsideSlide(shape As IShapeFromSlide) As Boolean
            ' A shape that only partly overlaps the slide still intersects it and is kept.
            Return Not shape.Geometry.Rectangle.IntersectsWith(shape.Slide.Rectangle)
        End Function

        ''' <summary>
        ''' True for every type other than text box, autoshape or placeholder, for example charts,
        ''' pictures, freeforms and groups.
        ''' </summary>
        Public Shared Function IsSpecialShape(shape As IShapeFromSlide) As Boolean
            Return Not shape.Type = Core.MsoShapeType.msoTextBox AndAlso shape.Type <> Core.MsoShapeType.msoAutoShape AndAlso shape.Type <> Core.MsoShapeType.msoPlaceholder
        End Function
    End Class
End Namespace
