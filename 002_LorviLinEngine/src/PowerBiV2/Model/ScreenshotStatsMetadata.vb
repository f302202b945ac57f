' Stats metadata for screenshot work, exposing batch size and elapsed milliseconds as strings
' through IMetadata.
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats.Tracking
Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Json)>
    Public Class ScreenshotStatsMetadata
        Implements IMetadata

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

        Public Sub New(ellapsedMilliseconds As Long, Optional batchSize As Integer = 1)
            ' Order is fixed, batch size then time; for example 250 ms with the default batch
            ' gives {"1", "250"}.
            Me.Metadata = {batchSize.ToString(), ellapsedMilliseconds.ToString()}
        End Sub
    End Class
End Namespace
