' Immutable pair of a key and an untyped value, both set once in the constructor.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
	Public Class MetadataEntryViewModel
		Public ReadOnly Property Key As String

		Public ReadOnly Property Value As Object

		Public Sub New(ByVal key As String, ByVal value As Object)
			Me.Key = key
			Me.Value = value
		End Sub
	End Class
End Namespace
