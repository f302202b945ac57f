' Data contract pairing a list of thumbnailed visuals with two integer counts: incompatible
' visuals and error visuals.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
	Friend Class InsertedVisualsInformation
        <DataMember>
		Public Property Visuals() As List(Of InsertedVisualWithThumbnail)
        <DataMember>
		Public Property IncompatibleVisuals() As Integer
        <DataMember>
		Public Property ErrorVisuals() As Integer

	End Class

End Namespace
