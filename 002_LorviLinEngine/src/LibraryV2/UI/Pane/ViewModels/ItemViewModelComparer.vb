' Equality comparer that treats two items as equal when their friendly path, name and modification
' date all match, for use in hash-based collections.
Namespace LibraryV2.UI.Pane.ViewModels
	Friend Class ItemViewModelComparer
		Implements IEqualityComparer(Of ItemViewModel)

		''' <summary>
		''' True if the three properties used for comparison are Equal.
		''' </summary>
		Public Overloads Function Equals(x As ItemViewModel, y As ItemViewModel) As Boolean Implements IEqualityComparer(Of ItemViewModel).Equals
			If x Is y Then
				Return True
			End If
			If x Is Nothing OrElse y Is Nothing Then
				Return False
			End If

			Return x.FriendlyPath.Equals(y.FriendlyPath) AndAlso x.Name.Equals(y.Name) AndAlso x.ModificationDate.Equals(y.ModificationDate)
		End Function

		Public Overloads Function GetHashCode(obj As ItemViewModel) As Integer Implements IEqualityComparer(Of ItemViewModel).GetHashCode
			' XOR of the same three fields keeps equal items at equal hashes; unlike Equals, a
			' null obj throws here.
			Return obj.FriendlyPath.GetHashCode() Xor obj.Name.GetHashCode() Xor obj.ModificationDate.GetHashCode()
		End Function
	End Class
End Namespace
