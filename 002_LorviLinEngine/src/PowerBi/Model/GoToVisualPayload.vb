' Data contract with two public integer fields: a slide id and a shape id.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

	<DataContract>
    Public Class GoToVisualPayload
        <DataMember>
        Public SlideId As Integer
        <DataMember>
		Public ShapeId As Integer

	End Class

End Namespace
