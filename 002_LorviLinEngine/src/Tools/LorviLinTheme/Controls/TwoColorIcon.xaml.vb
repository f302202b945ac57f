' Code-behind for an icon control exposing two Geometry and two SolidColorBrush dependency
' properties for its markup to bind. All four start as Nothing and have no change callbacks, so
' the class only stores what callers set.
Imports System.Windows

Namespace Tools.LorviLinTheme.Controls

	Public Partial Class TwoColorIcon

		Public Sub New()
			InitializeComponent()
		End Sub

		''' <summary>
		''' NameOf keeps the registered name equal to the property name, which bindings and the
		''' property system rely on, even after a rename.
		''' </summary>
		Public Shared ReadOnly Geometry1Property As DependencyProperty =
			DependencyProperty.Register(NameOf(Geometry1),
			GetType(System.Windows.Media.Geometry),
			GetType(TwoColorIcon),
			New PropertyMetadata())

		Public Property Geometry1 As System.Windows.Media.Geometry
			Get
				Return GetValue(Geometry1Property)
			End Get
			Set(value As System.Windows.Media.Geometry)
				SetValue(Geometry1Property, value)
			End Set
		End Property

		Public Shared ReadOnly Geometry2Property As DependencyProperty =
			DependencyProperty.Register(NameOf(Geometry2),
			GetType(System.Windows.Media.Geometry),
			GetType(TwoColorIcon),
			New PropertyMetadata())

		Public Property Geometry2 As System.Windows.Media.Geometry
			Get
				Return GetValue(Geometry2Property)
			End Get
			Set(value As System.Windows.Media.Geometry)
				SetValue(Geometry2Property, value)
			End Set
		End Property

		''' <summary>
		''' Both fills are typed SolidColorBrush, so gradient or image brushes cannot be assigned.
		''' </summary>
		Public Shared ReadOnly Fill1Property As DependencyProperty =
			DependencyProperty.Register(NameOf(Fill1),
			GetType(Media.SolidColorBrush),
			GetType(TwoColorIcon),
			New PropertyMetadata())

		Public Property Fill1 As Media.SolidColorBrush
			Get
				Return GetValue(Fill1Property)
			End Get
			Set(value As Media.SolidColorBrush)
				SetValue(Fill1Property, value)
			End Set
		End Property

		Public Shared ReadOnly Fill2Property As DependencyProperty =
			DependencyProperty.Register(NameOf(Fill2),
			GetType(Media.SolidColorBrush),
			GetType(TwoColorIcon),
			New PropertyMetadata())

		Public Property Fill2 As Media.SolidColorBrush
			Get
				Return GetValue(Fill2Property)
			End Get
			Set(value As Media.SolidColorBrush)
				SetValue(Fill2Property, value)
			End Set
		End Property

	End Class

End Namespace
