' Button subclass adding a Geometry dependency property so a style or template can bind a vector
' shape to draw on the button; it has no default value and no change callback.
Imports System.Windows
Imports System.Windows.Media

Namespace Tools.LorviLinTheme.Controls

	Public Class GeometryButton
		Inherits System.Windows.Controls.Button

		Public Shared ReadOnly GeometryProperty As DependencyProperty =
			DependencyProperty.Register(NameOf(Geometry),
			GetType(System.Windows.Media.Geometry),
			GetType(GeometryButton),
			New UIPropertyMetadata())

		Public Property Geometry As System.Windows.Media.Geometry
			Get
				Return GetValue(GeometryProperty)
			End Get
			Set(value As System.Windows.Media.Geometry)
				SetValue(GeometryProperty, value)
			End Set
		End Property
	End Class

End Namespace
