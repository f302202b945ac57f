' Holds the version string that every tag carries, serialized ahead of the other tag properties.
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model.Tag
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    <Serializable>
    Public Class PowerBiTagBase
        ''' <summary>
        ''' This is shared and writable, so changing it affects every tag constructed afterwards.
        ''' </summary>
        Public Shared Property CurrentVersion As String = "2.0"

        Public Sub New()
            Version = CurrentVersion
        End Sub

        <Newtonsoft.Json.JsonProperty(Order:=-1)>
        Public Property Version As String

    End Class
End Namespace
