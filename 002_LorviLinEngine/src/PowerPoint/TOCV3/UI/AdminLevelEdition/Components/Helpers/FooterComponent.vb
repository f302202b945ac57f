' Treats a PowerPoint shape as a footer by storing its name in the shape's NAME tag. A shape
' counts as a footer when that tag exists, and its text variable is recomputed from the name on
' every read.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Scripting
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.Helpers
	Friend Class FooterComponent
		Private Const FooterShapeTagKey As String = "NAME"

		Private ReadOnly _shape As Shape
		Friend Property FooterName As String
			Get
				Return _shape.Tags.Item(FooterShapeTagKey)
			End Get

			Set
				_shape.Tags.Add(FooterShapeTagKey, value)
			End Set
		End Property

		Friend ReadOnly Property TextVariable As String
			Get
				Return ScriptingTool.ItemNameToKey(FooterName)
			End Get
		End Property

		Friend Sub New(shape As Shape)
			_shape = shape
		End Sub

		Friend Shared Function IsFooterComponent(shape As Shape) As Boolean
			Return shape.Tags().HasTag(FooterShapeTagKey)
		End Function
	End Class
End Namespace
