' Data contract sent to request a screenshot: a type string, a configuration, untyped filters and
' changes, a token with its TokenType, and engine and screenshot ids.
Imports System.Runtime.Serialization
Namespace PowerBi.Model

    <DataContract>
    Class ScreenshotPayload

        <DataMember>
        Public Type As String
        <DataMember>
        Public Config As ConfigurationConstructor
        <DataMember>
        Public Filters As Object
        <DataMember>
        Public Changes As Object
        <DataMember>
        Public Token As String
        <DataMember>
        Public EngineId As String
        <DataMember>
        Public ScreenshotId As String
        <DataMember>
        Public TokenType As TokenType

        ''' <summary>
        ''' EngineId and ScreenshotId are not parameters; they start as empty strings rather than
        ''' Nothing.
        ''' </summary>
        Public Sub New(type As String, config As ConfigurationConstructor, filters As Object, token As String, tokenType As TokenType, changes As Object)
            Me.Type = type
            Me.Config = config
            Me.Filters = filters
            Me.Changes = changes
            Me.Token = token
            EngineId = ""
            ScreenshotId = ""
            Me.TokenType = tokenType
        End Sub
    End Class

End Namespace
