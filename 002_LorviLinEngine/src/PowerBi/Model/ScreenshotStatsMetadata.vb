' Stats metadata for screenshots, holding a batch size and an elapsed time as strings.
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats.Tracking

Namespace PowerBi.Model

    <Serializable, SerializedIn("Exchanges with TypeScript", Method.JSON)>
    Public Class ScreenshotStatsMetadata
        Implements IMetadata

        Public ReadOnly Property Metadata() As String() Implements IMetadata.Metadata

        ''' <summary>
        ''' The array puts batchSize first, the reverse of the parameter order. For example,
        ''' New(250) gives {"1", "250"}, and New(250, 4) gives {"4", "250"}.
        ''' </summary>
        Public Sub New(ellapsedMilliseconds As Long, Optional batchSize As Integer = 1)
            Metadata = {batchSize.ToString, ellapsedMilliseconds.ToString}
        End Sub
    End Class

End Namespace
