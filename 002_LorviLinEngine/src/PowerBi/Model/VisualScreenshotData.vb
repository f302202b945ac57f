' Serializable description of a captured visual: its type, configuration constructor, metadata and
' runtime, on top of the inherited version data.
Namespace PowerBi.Model

    <System.Runtime.Serialization.DataContract>
    Public Class VisualScreenshotData
        Inherits VisualScreenshotDataBase

        Public Const CefRuntimeTag As String = "CEF"

        ''' <summary>
        ''' New instances are stamped with the base type's CurrentVersion, so the other constructors
        ''' start from the current format.
        ''' </summary>
        Protected Sub New()
            Version = CurrentVersion
        End Sub

        ''' <summary>
        ''' Copies the four content properties from another instance. Because it chains to the
        ''' parameterless constructor, Version is reset to CurrentVersion rather than copied from
        ''' the source.
        ''' </summary>
        Protected Sub New(visual As VisualScreenshotData)
            Me.New()
            Type = visual.Type
            VisualConfiguration = visual.VisualConfiguration
            VisualMetadata = visual.VisualMetadata
            Runtime = visual.Runtime
        End Sub

        ''' <summary>
        ''' Unlike the other constructors, this one takes the version as given, so a stored older
        ''' version is kept as is.
        ''' </summary>
        Friend Sub New(version As String, type As String, visualConfiguration As ConfigurationConstructor, visualMetadata As VisualMetadata, runtime As String)
            Me.Version = version
            Me.Type = type
            Me.VisualConfiguration = visualConfiguration
            Me.VisualMetadata = visualMetadata
            Me.Runtime = runtime
        End Sub

        ''' <summary>
        ''' The JSON Order values fix the output sequence as Type, VisualConfiguration,
        ''' VisualMetadata, then Runtime.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(Order:=1)>
        Public Property Type As String

        <Newtonsoft.Json.JsonProperty(Order:=2)>
        Public Property VisualConfiguration As ConfigurationConstructor

        <Newtonsoft.Json.JsonProperty(Order:=3)>
        Public Property VisualMetadata As VisualMetadata

        <Newtonsoft.Json.JsonProperty(Order:=4)>
        Public Property Runtime As String
    End Class

End Namespace
