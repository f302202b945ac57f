' Builds a metadata array that holds a content-source label, then the template name, then each
' item name in order.
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Insert

Public Class ContentSourceMetadata: Implements IMetadata

	Public Sub New(contentSourceFriendlyName As String, contentSourcePath As String, templateName As String,
	               itemNames As IEnumerable(Of String))
		' A path "P" and a name "N" give "P - N". An empty or null path gives just "N".
		Dim separator = If(String.IsNullOrEmpty(contentSourcePath), "", " - ")
		Dim contentSource = $"{contentSourcePath}{separator}{contentSourceFriendlyName}"
		_Metadata = {contentSource, templateName}.Concat(itemNames).ToArray()
	End Sub

	Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
End Class
End Namespace
