' Late-bound wrapper around a PowerPoint guide object that reads its orientation and position and
' deletes it, with no compile-time binding to the guide type.
Imports Microsoft.Office.Interop

Namespace PowerPoint.Studio.InsertGuides
Public Class GuideLikeObject
	Private ReadOnly _guide As Object

	Public Sub New(guide As Object)
		_guide = guide
	End Sub

	Public ReadOnly Property Orientation As PpGuideOrientation
		Get
			Return DirectCast(_guide.Orientation, PpGuideOrientation)
		End Get
	End Property

	Public ReadOnly Property Position As Single
		Get
			Return DirectCast(_guide.Position, Single)
		End Get
	End Property

	Public Sub Delete()
		_guide.Delete()
	End Sub
End Class
End Namespace
