' TextBox subclass adding a list of string items and a drop-down open flag as dependency
' properties a template can bind.
Imports System.Windows
Imports System.Windows.Controls

Namespace Tools.LorviLinTheme.Controls

	Public Class TextBoxWithDropDown
		Inherits TextBox

		Public Shared Property ItemsProperty As DependencyProperty =
								 DependencyProperty.Register("Items",
								 GetType(List(Of String)),
								 GetType(TextBoxWithDropDown),
								 New PropertyMetadata())

		''' <summary>
		''' A plain List raises no change notice, so adding to the same list is not seen; only
		''' assigning a new list is.
		''' </summary>
		Public Property Items As List(Of String)
			Get

				Return GetValue(ItemsProperty)
			End Get
			Set(value As List(Of String))

				SetValue(ItemsProperty, value)
			End Set
		End Property

		''' <summary>
		''' No default is given, so the drop-down starts closed (False).
		''' </summary>
		Public Shared Property IsDropDownOpenProperty As DependencyProperty =
								 DependencyProperty.Register("IsDropDownOpen",
								 GetType(Boolean),
								 GetType(TextBoxWithDropDown),
								 New PropertyMetadata())

		Public Property IsDropDownOpen As Boolean
			Get

				Return GetValue(IsDropDownOpenProperty)
			End Get
			Set(value As Boolean)

				SetValue(IsDropDownOpenProperty, value)
			End Set
		End Property

	End Class

End Namespace
