' Bundles a captured bitmap with the zoom factor and visual state changes recorded for it.
' Disposing the result also disposes that bitmap.
Imports VisualStateChanges = LorviLin.Engine.PowerBi.Model.VisualStateChanges
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    <Serializable>
    Public Class ScreenshotResult
        Implements IDisposable

        Public ReadOnly Property Bitmap As Drawing.Bitmap
        Public ReadOnly Property ZoomFactor As Single
        Public ReadOnly Property StateChanges As VisualStateChanges

        Public Sub New(bitmap As Drawing.Bitmap, zoomFactor As Single, stateChanges As VisualStateChanges)
            _Bitmap = bitmap
            _StateChanges = stateChanges
            _ZoomFactor = zoomFactor
        End Sub

        ''' <summary>
        ''' The result takes ownership of the bitmap passed to its constructor, so callers must not
        ''' use that bitmap after disposing this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Bitmap.Dispose()
        End Sub
    End Class
End Namespace
