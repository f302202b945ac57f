' Late-bound wrapper that returns a slide master's guides as a new GuidesLikeObject on each read.
Namespace PowerPoint.Studio.InsertGuides
Class MasterLikeObject
	Private ReadOnly _master As Object

	Public Sub New(master As Object)
		_master = master
	End Sub

	Public ReadOnly Property Guides As GuidesLikeObject
		Get
			Return New GuidesLikeObject(_master.Guides)
		End Get
	End Property
End Class
End Namespace
