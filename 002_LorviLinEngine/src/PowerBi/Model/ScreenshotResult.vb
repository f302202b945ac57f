' Data contract reporting the outcome of one visual's screenshot, keyed by slide id and old shape
' id.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
    Class ScreenshotResult
        <DataMember>
        Public Property SlideId() As Integer
        <DataMember>
        Public Property OldShapeId() As Integer
        <DataMember>
        Public Property Visual() As VisualUpdatePayload
        <DataMember>
        Public Property ResultType() As ScreenshotResultType
        <DataMember>
        Public Property ErrorObject() As Jsto.QueryException

        ''' <summary>
        ''' errorObject is optional and defaults to Nothing, so success results carry no error.
        ''' </summary>
        Public Sub New(slideId As Integer, oldShapeId As Integer, visual As VisualUpdatePayload, resultType As ScreenshotResultType, Optional errorObject As Jsto.QueryException = Nothing)
            Me.SlideId = slideId
            Me.OldShapeId = oldShapeId
            Me.Visual = visual
            Me.ResultType = resultType
            Me.ErrorObject = errorObject
        End Sub

        ''' <summary>
        ''' Success carries the new visual payload and leaves ErrorObject as Nothing.
        ''' </summary>
        Public Shared Function WithSuccess(slideId As Integer, oldShapeId As Integer, newVisual As VisualUpdatePayload) As ScreenshotResult
            Return New ScreenshotResult(slideId, oldShapeId, newVisual, ScreenshotResultType.Success)
        End Function

        ''' <summary>
        ''' Failure carries the old visual payload together with the error that occurred, so the
        ''' caller can keep the shape it already had.
        ''' </summary>
        Public Shared Function WithFailure(slideId As Integer, oldShapeId As Integer, oldVisual As VisualUpdatePayload, errorObject As Jsto.QueryException) As ScreenshotResult
            Return New ScreenshotResult(slideId, oldShapeId, oldVisual, ScreenshotResultType.Failure, errorObject)
        End Function

    End Class

End Namespace
