' Reports the outcome of a visual update. Success and Failure build each result from the request
' parameters, recording the new and previous shape info, the resulting tag and any query error.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.JstoV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Model.Tag

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    Public Class VisualUpdateResult

        Friend Sub New(resultType As PossibleResultType, shapeInfo As Object, oldShapeInfo As Object, tag As PowerBiTagWithShapeInfos, Optional errorObject As QueryException = Nothing)
            Me.ShapeInfo = shapeInfo
            Me.OldShapeInfo = oldShapeInfo
            Visual = tag
            Me.ResultType = resultType
            Me.ErrorObject = errorObject
        End Sub

        Public Property ShapeInfo As Object
        Public Property OldShapeInfo As Object
        Public Property Visual As PowerBiTagWithShapeInfos
        Public Property ResultType As PossibleResultType
        Public Property ErrorObject As QueryException

        ''' <summary>
        ''' The new shape info comes from newTag and the old one from params, so callers can compare
        ''' the state before and after the update.
        ''' </summary>
        Public Shared Function Success(params As VisualUpdateParams, newTag As PowerBiTagWithShapeInfos) As VisualUpdateResult
            Return New VisualUpdateResult(PossibleResultType.Success, newTag.ShapeInfo, params.ShapeInfo, newTag, Nothing)
        End Function

        ''' <summary>
        ''' On failure, both shape infos are the request's own. The request itself is returned as
        ''' the visual, since VisualUpdateParams is a PowerBiTagWithShapeInfos.
        ''' </summary>
        Public Shared Function Failure(params As VisualUpdateParams, errorObject As QueryException) As VisualUpdateResult
            Return New VisualUpdateResult(PossibleResultType.Failure, params.ShapeInfo, params.ShapeInfo, params, errorObject)
        End Function

        ''' <summary>
        ''' Members start at 1, so the default value 0 matches neither outcome.
        ''' </summary>
        Public Enum PossibleResultType As Integer
            Success = 1
            Failure = 2
        End Enum
    End Class
End Namespace
