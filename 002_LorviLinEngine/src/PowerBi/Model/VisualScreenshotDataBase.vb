' Base for visual screenshot data, holding a version string.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
	Public Class VisualScreenshotDataBase
        Public Property CurrentVersion() As String = "1.4"

        <Newtonsoft.Json.JsonProperty(Order:=-1)>
        Public Property Version() As String = CurrentVersion

	End Class

End Namespace
