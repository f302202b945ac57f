' Wraps a late-bound custom document properties collection so that callers can add string
' properties, and can look up a property without handling the exception that a failed lookup
' raises.
Namespace ImportExcel.Helpers
Public Class DocumentPropertiesWrapper
	Private ReadOnly _customDocumentProperties As Object

	Public Sub New(customDocumentProperties As Object)
		_customDocumentProperties = customDocumentProperties
	End Sub

	Public Sub AddString(key As String, value As String)
		_customDocumentProperties.Add(key, False, Global.Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, value)
	End Sub

	<DebuggerNonUserCode>
	Public Function GetItemOrNothing(key As String) As DocumentPropertyWrapper
		' Any failure during the lookup, including an absent key, makes the method return Nothing
		' rather than throw.
		Try
			Dim item As Object = _customDocumentProperties(key)
			Return New DocumentPropertyWrapper(item)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function
End Class
End Namespace
