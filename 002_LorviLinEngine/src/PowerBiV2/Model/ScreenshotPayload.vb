' JSON-serializable request for one screenshot, holding the link type, embedding configuration,
' filters, optional changes and an access token with its kind. Newtonsoft builds it through the
' marked constructor, matching JSON properties to parameters by name.
Imports LorviLin.Common.Attributes
Imports Newtonsoft.Json

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Json)>
    Public Class ScreenshotPayload

        ''' <summary>
        ''' When the JSON omits them, changes stays Nothing and tokenType becomes Aad.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(type As Tag.LinkType, config As Tag.EmbeddingConfiguration, filters As Object, token As String, Optional changes As Object = Nothing, Optional tokenType As Model.TokenType = Model.TokenType.Aad)
            Me.Type = type
            Me.Config = config
            Me.Filters = filters
            Me.Changes = changes
            Me.Token = token
            Me.TokenType = tokenType
        End Sub

        Public Property Type As Tag.LinkType

        Public Property Config As Tag.EmbeddingConfiguration

        ''' <summary>
        ''' Typed as Object, so any JSON shape is kept as the deserializer reads it.
        ''' </summary>
        Public Property Filters As Object

        Public Property Changes As Object

        Public Property Token As String

        Public Property TokenType As Model.TokenType
    End Class
End Namespace
