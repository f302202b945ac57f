' Payload contract with the selected visuals' updates and two flags; visible only within its
' assembly.
Imports System.Runtime.Serialization

Namespace PowerBi.Model
<DataContract>
Friend Class UpdateVisualsPayload
    <DataMember>
    Public Property SelectedVisuals As List(Of VisualUpdatePayload)

    <DataMember>
    Public Property EditingFilters As Boolean

    <DataMember>
    Public Property HasUnselectedVisuals As Boolean
End Class
End Namespace
