' Extends a TextBox with dependency properties a search bar template can bind to: visibility of a
' search icon and of a cross button, the command that button runs, a placeholder text and a
' pre-search result object. The class holds no logic of its own; it only stores these values, so
' showing parts, running the command and using the pre-search result all rest on the template and
' on whoever sets the properties.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources

Namespace Tools.LorviLinTheme.Controls
	Public Class LorviLinSearchBar
		Inherits TextBox

		''' <summary>
		''' Starts collapsed; callers set Visible to show the icon.
		''' </summary>
		Public Shared ReadOnly SearchIconVisibilityProperty As DependencyProperty =
			DependencyProperty.Register("SearchIconVisibility",
			GetType(Visibility),
			GetType(LorviLinSearchBar),
			New UIPropertyMetadata(Visibility.Collapsed))

		Public Property SearchIconVisibility As Visibility
			Get
				Return GetValue(SearchIconVisibilityProperty)
			End Get
			Set(value As Visibility)
				SetValue(SearchIconVisibilityProperty, value)
			End Set
		End Property

		''' <summary>
		''' Also starts collapsed, independently of the search icon.
		''' </summary>
		Public Shared ReadOnly CrossButtonVisibilityProperty As DependencyProperty =
			DependencyProperty.Register("CrossButtonVisibility",
			GetType(Visibility),
			GetType(LorviLinSearchBar),
			New UIPropertyMetadata(Visibility.Collapsed))

		Public Property CrossButtonVisibility As Visibility
			Get
				Return GetValue(CrossButtonVisibilityProperty)
			End Get
			Set(value As Visibility)
				SetValue(CrossButtonVisibilityProperty, value)
			End Set
		End Property

		''' <summary>
		''' No default, so a binding to this command gets Nothing until one is set.
		''' </summary>
		Public Shared ReadOnly CrossButtonCommandProperty As DependencyProperty =
			DependencyProperty.Register("CrossButtonCommand",
			GetType(ICommand),
			GetType(LorviLinSearchBar),
			New UIPropertyMetadata())

		Public Property CrossButtonCommand As ICommand
			Get
				Return GetValue(CrossButtonCommandProperty)
			End Get
			Set(value As ICommand)
				SetValue(CrossButtonCommandProperty, value)
			End Set
		End Property

		''' <summary>
		''' Typed by the IPreSearchResult interface, so any implementing object can be assigned.
		''' </summary>
		Public Shared ReadOnly PreSearchResultProperty As DependencyProperty =
			DependencyProperty.Register("PreSearchResult",
			GetType(IPreSearchResult),
			GetType(LorviLinSearchBar),
			New UIPropertyMetadata())

		Public Property PreSearchResult As IPreSearchResult
			Get
				Return GetValue(PreSearchResultProperty)
			End Get
			Set(value As IPreSearchResult)
				SetValue(PreSearchResultProperty, value)
			End Set
		End Property

		''' <summary>
		''' Defaults to an empty string rather than Nothing, so bound text never needs a null check.
		''' </summary>
		Public Shared ReadOnly PlaceholderTextProperty As DependencyProperty =
			DependencyProperty.Register("PlaceholderText",
			GetType(String),
			GetType(LorviLinSearchBar),
			New UIPropertyMetadata(String.Empty))

		Public Property PlaceholderText As String
			Get
				Return GetValue(PlaceholderTextProperty)
			End Get
			Set(value As String)
				SetValue(PlaceholderTextProperty, value)
			End Set
		End Property
	End Class
End Namespace
