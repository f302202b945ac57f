' Exposes the value of one late-bound document property as a string, read through ToString and
' assigned back directly.
Namespace ImportExcel.Helpers
Public Class DocumentPropertyWrapper
    Private ReadOnly _documentProperty As Object

	Public Property Value As String
		Get
			Return _documentProperty.Value.ToString()
		End Get
		Set(value As String)
			_documentProperty.Value = value
		End Set
	End Property

	Public Sub New(documentProperty As Object)
		_documentProperty = documentProperty
	End Sub

End Class
End Namespace
