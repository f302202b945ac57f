' Holds shared state for a shape-style preview: storage shapes keyed by style, the shape range
' being previewed, and original shape styles. DeleteAndClear deletes every storage shape,
' reselects the targets if the selection moved away from shapes, and always ends by clearing.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace PowerpointToolbox.ShapeManipulation.Formatting

Friend Class StorageShapeCache

    Public Shared ReadOnly Property Shapes As New Dictionary(Of IShapeStyle, Shape)
    Public Shared Property TargetShapes As ShapeRange
    Public Shared Property OriginalShapeStyles As IDictionary(Of Shape, ShapeStyle)

    Public Shared Sub DeleteAndClear()

        Try
            ' Each delete has its own Try so one failure doesn't stop the rest; reading Id is
            ' guarded too, as a failing shape may not answer it.
            For Each shape In Shapes.Values
                Try
                    shape.Delete()
                Catch ex As Exception
                    Dim shapeId As String
                    Try
                        shapeId = CStr(shape.Id)
                    Catch
                        shapeId = "unknown"
                    End Try
                    Log.Error($"Shape style Applier: Failed removing storage shape with ID {shapeId}", ex)
                End Try
            Next

            RestoreShapeSelectionIfNeeded()
        Finally
            ' Finally makes Clear run even when restoring the selection throws.
            Clear()
        End Try

    End Sub

    ''' <summary>
    ''' OriginalShapeStyles is left untouched here; only the targets and storage shapes are reset.
    ''' </summary>
    Public Shared Sub Clear()
        TargetShapes = Nothing
        Shapes.Clear()
    End Sub

    Private Shared Sub RestoreShapeSelectionIfNeeded()
        If TargetShapes Is Nothing Then Exit Sub

        Dim docWin As DocumentWindow = Global.LorviLin.Engine.Engine.PowerPoint.Application.ActiveWindow

        Dim selection As Selection = docWin.Selection
        Dim shapesStillSelected As Boolean = selection.Type = PpSelectionType.ppSelectionShapes

        If shapesStillSelected Then
            'The user has not selected anything else since the last preview, the initial selection of shape is still in memory => No need to reselect it.
            Exit Sub
        End If

        ' msoTrue replaces whatever is selected now with the original target shapes.
        TargetShapes.Select(MsoTriState.msoTrue)
    End Sub

End Class

End Namespace
