' Pastes a stored shape style into the presentation: onto the slide master when the active window
' shows master view, otherwise onto each active slide. After pasting, the saved Left and Top are
' applied unless they sit at the Single.MinValue sentinel that marks an unknown position. A
' missing master or missing slides raise an ErrorMessageException. The insert action is tracked
' only after a successful insertion.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.CustomShapes
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Public Class CustomShapeInserter
        Implements ICustomShapeInserter

        ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
            _application = application
        End Sub

        Public Sub TryInsert(shapeStyle As IShapeStyle) Implements ICustomShapeInserter.TryInsert
            If _application.TryGetActiveWindow().ActualViewType = PpViewType.ppViewSlideMaster Then
                ' We are editing the master
                Dim master = TryGetMaster()
                If master Is Nothing Then
                    Throw New ErrorMessageException(Messages.Instance.CustomShapes.CannotGetMasterView)
                End If
                InsertOnMaster(master, shapeStyle)
            Else
                Dim slides = ToolsPpt.GetActiveSlidesOrNothing(_application)
                If slides Is Nothing Then
                    Throw New ErrorMessageException(Messages.Instance.CustomShapes.CannotGetActiveSlides)
                End If
                InsertInto(slides, shapeStyle)
            End If

            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.PPTInsertCustomShape)
        End Sub

        Private Sub InsertInto(slides As SlideRange, shapeStyle As IShapeStyle)
            ' Each slide in the range receives its own pasted copy, positioned independently.
            For Each slide As Slide In slides
                Dim shape As Shape = PptShapeSerializer.DeserializeAndPaste(slide, shapeStyle.ShapeData)
                TryApplyPosition(shape, shapeStyle)
            Next
        End Sub

        Private Sub InsertOnMaster(master As Master, shapeStyle As IShapeStyle)
            ' The paste callback targets the master's shape collection, so the deserialized data
            ' lands on the master instead of on a slide.
            Dim pastedShapes = ShapeSerializer.DeserializeAndPaste(shapeStyle.ShapeData,
                                                                   ShapeSerializer.SupportedTypes.Standard,
                                                                   Function() master.Shapes.Paste())
            TryApplyPosition(pastedShapes, shapeStyle)
        End Sub

        Private Function TryGetMaster() As Master
            Try
                Dim presentation = _application.TryGetActivePresentation()

                ' In master view the view's Slide is the master itself. Any failure here,
                ' including the cast, returns Nothing so that TryInsert raises its error message.
                Return CType(presentation.Application.ActiveWindow.View.Slide, Master)
            Catch
                Return Nothing
            End Try
        End Function

        Private Sub TryApplyPosition(shape As Shape, shapeStyle As IShapeStyle)
            If HasKnownPosition(shapeStyle) Then
                shape.Left = shapeStyle.Left
                shape.Top = shapeStyle.Top
            End If
        End Sub

        ''' <summary>
        ''' Overload for the master path, where pasting yields a range; setting the range's Left and
        ''' Top moves its shapes together.
        ''' </summary>
        Private Sub TryApplyPosition(shapeRange As ShapeRange, shapeStyle As IShapeStyle)
            If HasKnownPosition(shapeStyle) Then
                shapeRange.Left = shapeStyle.Left
                shapeRange.Top = shapeStyle.Top
            End If
        End Sub

        Private Shared Function HasKnownPosition(shapeStyle As IShapeStyle) As Boolean
            ' Both coordinates must be more than one point away from Single.MinValue. For example,
            ' Left 120 with Top at the sentinel gives False, and the shape keeps its paste
            ' position.
            Return Math.Abs(shapeStyle.Left - CustomShapeSerializer.InvalidCustomShapeInfo.Left) > 1 AndAlso
                Math.Abs(shapeStyle.Top - CustomShapeSerializer.InvalidCustomShapeInfo.Top) > 1
        End Function

    End Class
End Namespace
