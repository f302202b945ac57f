' Late-bound wrapper over a PowerPoint guides collection that counts, indexes and adds guides,
' wrapping each guide it returns in a new GuideLikeObject.
Imports Microsoft.Office.Interop

Namespace PowerPoint.Studio.InsertGuides
Public Class GuidesLikeObject
	Private ReadOnly _guides As Object

	Public Sub New(guides As Object)
		_guides = guides
	End Sub

	Public ReadOnly Property Count As Integer
		Get
			Return DirectCast(_guides.Count, Integer)
		End Get
	End Property

	Public Function Item(index As Integer) As GuideLikeObject
		Return New GuideLikeObject(_guides.Item(index))
	End Function

	''' <summary>
	''' Default property, so guides(i) reads the same as Item(i); the callers' loops treat indexes
	''' as running from 1 to Count.
	''' </summary>
	Default Public Property Guide(index As Integer) As GuideLikeObject
		Get
			Return Item(index)
		End Get
		Set
			SetItem(index, Value)
		End Set
	End Property

	Private Sub SetItem(index As Integer, value As Object)
		_guides.Item(index) = value
	End Sub

	Public Sub Add(orientation As PpGuideOrientation, position As Double)
		_guides.Add(orientation, position)
	End Sub
End Class
End Namespace
