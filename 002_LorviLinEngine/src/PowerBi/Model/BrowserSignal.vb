' Names a browser event and its payload; ToString turns the pair into script that raises it in the
' page.
Imports System.Runtime.Serialization
Imports LorviLin.Common.Serialization

Namespace PowerBi.Model
<DataContract>
Public Class BrowserSignal
    <DataMember>
    Public Property Name As String

    <DataMember>
    Public Property Content As Object

    Public Sub New(name As String, Optional content As Object = Nothing)
        Me.Name = name
        Me.Content = content
    End Sub

    Public Overrides Function ToString() As String
        Dim json = JavaScriptSerializer.SerializeToJavaScriptJson(Me.Content)
        ' Doubled braces give literal braces, so the result is window.dispatchEvent(new
        ' CustomEvent(name, { detail: json })) with the payload as the detail.
        Dim script = $"window.dispatchEvent(new CustomEvent('{Me.Name}', {{ detail: {json} }}))"
        Return script
    End Function
End Class
End Namespace
