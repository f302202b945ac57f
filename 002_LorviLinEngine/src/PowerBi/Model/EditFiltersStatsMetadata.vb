' Tracking metadata whose single entry is the flag as text, so true becomes "True" and false
' becomes "False".
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats

Namespace PowerBi.Model
<SerializedIn("Exchanges with TypeScript", Method.JavaScriptJson, "")>
<Serializable>
Public Class EditFiltersStatsMetadata
    Implements Tracking.IMetadata

    Public ReadOnly Property Metadata As String() Implements Tracking.IMetadata.Metadata

    Public Sub New(hasUnselectedVisuals As Boolean)
        Metadata = {hasUnselectedVisuals.ToString()}
    End Sub
End Class
End Namespace
