' Extends InsertedVisual with a string key and untyped changes. ScreenshotResult carries one as
' Visual.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
    Class VisualUpdatePayload
        Inherits InsertedVisual

        <DataMember>
        Public Property VisualKey() As String
        <DataMember>
        Public Property Changes() As Object

    End Class
End Namespace
