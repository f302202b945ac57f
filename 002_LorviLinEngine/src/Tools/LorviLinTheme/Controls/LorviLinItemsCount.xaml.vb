' Code-behind for a control showing an item count with an icon and a color, each stored as a
' dependency property its markup can bind to. The properties only hold values: there are no
' callbacks or coercion, so whatever is set is shown as given.
Imports System.Windows

Namespace Tools.LorviLinTheme.Controls

	Public Class LorviLinItemsCount

		''' <summary>
		''' No default is given, so ItemsCount starts at 0, the Integer default, and negative counts
		''' are not rejected.
		''' </summary>
		Public Shared ReadOnly ItemsCountProperty As DependencyProperty =
			DependencyProperty.Register("ItemsCount",
			GetType(Integer),
			GetType(LorviLinItemsCount),
			New PropertyMetadata())

		''' <summary>
		''' Icon and Color start as Nothing until a caller sets them.
		''' </summary>
		Public Shared ReadOnly IconProperty As DependencyProperty =
			DependencyProperty.Register("Icon",
			GetType(Controls.TwoColorIcon),
			GetType(LorviLinItemsCount),
			New PropertyMetadata())

		Public Shared ReadOnly ColorProperty As DependencyProperty =
								  DependencyProperty.Register("Color",
								  GetType(Media.SolidColorBrush),
								  GetType(LorviLinItemsCount),
								  New PropertyMetadata())

		Public Sub New()

			' Cet appel est requis par le concepteur.
			InitializeComponent()

			' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

		End Sub

		Public Property ItemsCount As Integer
			Get
				Return GetValue(ItemsCountProperty)
			End Get
			Set(value As Integer)
				SetValue(ItemsCountProperty, value)
			End Set
		End Property

		Public Property Icon As Controls.TwoColorIcon
			Get
				Return GetValue(IconProperty)
			End Get
			Set(value As Controls.TwoColorIcon)
				SetValue(IconProperty, value)
			End Set
		End Property

		Public Property Color As Media.SolidColorBrush
			Get
				Return GetValue(ColorProperty)
			End Get
			Set(value As Media.SolidColorBrush)
				SetValue(ColorProperty, value)
			End Set
		End Property

	End Class

End Namespace
