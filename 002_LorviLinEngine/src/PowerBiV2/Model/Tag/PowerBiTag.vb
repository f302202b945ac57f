' Describes an embedded visual as a versioned tag whose four data properties serialize in a fixed
' order after Version. Its constructors either start fresh at the current version, copy another
' tag, copy it and then re-crop, or rebuild a tag from given values.
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model.Tag
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    Public Class PowerBiTag
        Inherits PowerBiTagBase

        Public Sub New()
            Version = CurrentVersion
        End Sub

        Protected Sub New(visual As PowerBiTag)
            Me.New()
            ' Copies property references, so the new tag shares any reference-type values with the
            ' source tag.
            Me.Type = visual.Type
            Me.VisualConfiguration = visual.VisualConfiguration
            Me.VisualMetadata = visual.VisualMetadata
            Me.Runtime = visual.Runtime
        End Sub

        Protected Sub New(visual As PowerBiTag, crop As CropDimensions)
            Me.New(visual)
            ' VisualConfiguration is the same object as the source tag's, so the crop is set on
            ' the source's configuration as well. A missing configuration throws
            ' NullReferenceException.
            Me.VisualConfiguration.Crop = crop
        End Sub

        Friend Sub New(version As String, type As LinkType, visualConfiguration As EmbeddingConfiguration, visualMetadata As LinkMetadata, runtime As String)
            ' Takes the given version instead of CurrentVersion, so a tag can be rebuilt with any
            ' version string.
            Me.Version = version
            Me.Type = type
            Me.VisualConfiguration = visualConfiguration
            Me.VisualMetadata = visualMetadata
            Me.Runtime = runtime
        End Sub

        <Newtonsoft.Json.JsonProperty(Order:=1)>
        Public Property Type As LinkType

        <Newtonsoft.Json.JsonProperty(Order:=2)>
        Public Property VisualConfiguration As EmbeddingConfiguration

        <Newtonsoft.Json.JsonProperty(Order:=3)>
        Public Property VisualMetadata As LinkMetadata

        <Newtonsoft.Json.JsonProperty(Order:=4)>
        Public Property Runtime As String

    End Class
End Namespace
