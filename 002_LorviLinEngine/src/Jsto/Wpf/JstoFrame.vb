' Data-contract record holding a frame's name and URL.
Imports System.Runtime.Serialization

Namespace Jsto.Wpf
    <DataContract>
    Public Class JstoFrame
        <DataMember>
        Public Name As String

        <DataMember>
        Public Url As String
    End Class
End Namespace
