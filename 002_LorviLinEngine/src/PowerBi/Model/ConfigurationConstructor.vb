' Data contract grouping an id, a height and width, an embed URL, page and visual names, a
' serialized bookmark state with its hash, and a locale. ScreenshotPayload carries one as its
' Config.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

	<DataContract>
	Public Class ConfigurationConstructor

#Region "property"
		<DataMember>
		Public Property Id() As String
		<DataMember>
		Public Property Height() As Double
		<DataMember>
		Public Property Width() As Double
		<DataMember>
		Public Property EmbedUrl() As String
		<DataMember>
		Public Property VisualPageName() As String
		<DataMember>
		Public Property VisualName() As String
		<DataMember>
		Public Property State() As SerializedBookmark
		<DataMember>
		Public Property StateHash() As String
		<DataMember>
		Public Property Locale() As String

#End Region

	End Class

End Namespace
