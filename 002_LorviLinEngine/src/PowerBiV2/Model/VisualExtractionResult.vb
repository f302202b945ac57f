' JSON-serializable outcome of extracting visuals: the tagged visuals with shape info, plus counts
' of incompatible and failed visuals.
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Json)>
    Public Class VisualExtractionResult

        Public Sub New(visuals As List(Of Tag.PowerBiTagWithShapeInfos), incompatibleVisuals As Integer, errorVisuals As Integer)
            ' The list reference is stored, so later changes by the caller show here.
            Me.Visuals = visuals
            Me.IncompatibleVisuals = incompatibleVisuals
            Me.ErrorVisuals = errorVisuals
        End Sub

        Public Property Visuals As List(Of Tag.PowerBiTagWithShapeInfos)

        Public Property IncompatibleVisuals As Integer

        Public Property ErrorVisuals As Integer

    End Class
End Namespace
